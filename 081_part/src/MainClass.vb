' Presents a modal form that splits a restaurant table's bill by diner. On load it reads its
' settings from a ?name=value parameter string and wires each button placed directly on the form
' to one click handler. It then fills up to eight account buttons with the table's unprinted
' per-diner accounts, including those of a joined table. Pressing a discount button stores a
' percentage; pressing an account button marks that account printed with the discount, prints its
' itemised bill with tip from a report template, and clears the discount. The form closes when no
' unprinted accounts remain or when an unrecognised button is pressed.
Imports System.IO
Imports SQLCloudV24

Public Class MainClass
    ''' <summary>
    ''' Used to look up script source in EjecutaNetScript and passed on to the script runner;
    ''' ConnectionString serves the bill data and the report queries.
    ''' </summary>
    Public scriptsConnectionString As String
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    Public sq As New SQLCloudV24.SQLCloud
    Public gf As New GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Parameter string read by ObtieneParametro, in the form ?Name=value?Name2=value2; names are
    ''' matched without regard to case.
    ''' </summary>
    Public MyParameters As String = ""

    Public Const iAnchoBtn As Integer = 144
    Public Const iAltoBtn As Integer = 92

    Public iColumnasTotales As Integer = 0
    Public iFilasTotales As Integer = 0

    Public bandera As Boolean = False

    Public iAnchoInicial As Integer = 0
    Public iAltoInicial As Integer = 0

    Public iPosX As Integer = 0
    Public iPosY As Integer = 0

    Public iFila As Integer = 0
    Public iColumna As Integer = 0

    Public Const iFactorAncho As Decimal = 2.5D
    Public Const iFactorAlto As Decimal = 16D

    ''' <summary>
    ''' Discount percentage taken from the last discount button pressed; Boton_Click sets it back to
    ''' 0 after each account is printed, so a discount covers one account.
    ''' </summary>
    Public Descuento As Integer = 0

    ''' <summary>
    ''' Diner number parsed from an account button; the value NADA makes ActualizaTabla and
    ''' imprimeCuenta return at once.
    ''' </summary>
    Public Comensal As String = ""

    Public impresora As String = ""

    ''' <summary>
    ''' Tip settings held as numeric text: propina1 is a percentage of the discounted total and
    ''' propina2 a fixed amount shared among diners; imprimeCuenta uses propina2 only when propina1
    ''' is zero.
    ''' </summary>
    Public propina1 As String = ""
    Public propina2 As String = ""

    Public mesero As String = ""
    ''' <summary>
    ''' Scroll offset for the account buttons: button v shows account row v - var, so a value of 1
    ''' puts row 0 on the first button.
    ''' </summary>
    Public var As Integer = 0
    ''' <summary>
    ''' Table number, re-read from the Mesa parameter on every llenaDatos call; the update and print
    ''' queries depend on it having been set there.
    ''' </summary>
    Public Mesax As Integer = 0

    ''' <summary>
    ''' Builds the form's controls and shows it modally, returning only after it closes.
    ''' </summary>
    Sub Main()

        InitializeComponent()

        ShowDialog()

        Exit Sub

    End Sub

    Private Sub Boton_Click(sender As Object, e As EventArgs)
        Dim _btn As Button

        _btn = CType(sender, Button)

        ' Buttons are told apart by name: the two scroll buttons, names containing btnVenta
        ' (accounts) and names containing btnDesc (discounts); any other button closes the form.
        Select Case _btn.Name
            Case "btnArriba"
                llenaDatos("left")

            Case "btnAbajo"
                llenaDatos("rigth")

            Case Else
                If Me.ClAt("btnVenta", _btn.Name) Then
                    ' Account text reads "Comensal: 3, " followed by a line break and the amount.
                    ' Cutting before the comma gives "Comensal: 3", and keeping what follows the
                    ' colon leaves " 3", which the later numeric conversions read as 3.
                    Comensal = Mid(Controls.Item(_btn.Name).Text, 1, Me.ClAt(",", Controls.Item(_btn.Name).Text) - 1)
                    Comensal = Mid(Comensal, Me.ClAt(":", Comensal) + 1)

                    ActualizaTabla(Comensal, Descuento)
                    imprimeCuenta(Comensal, Descuento)

                    Comensal = "NADA"
                    Descuento = 0
                Else
                    If Me.ClAt("btnDesc", _btn.Name) Then
                        ' Keeps the text before the percent sign, so "20% de descuento" gives 20.
                        Descuento = Mid(Controls.Item(_btn.Name).Text, 1, Me.ClAt("%", Controls.Item(_btn.Name).Text) - 1)
                    Else
                        Me.Close()
                    End If
                End If
        End Select
        Exit Sub

    End Sub

    Private Sub SELECCTARESTAURANT_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Dim ctrl As Control

        For Each ctrl In Controls
            ' Every control is resized to a tenth of the form's width and height; for example, an
            ' 800x600 form gives 80x60 controls. Control positions are not changed.
            ctrl.Size = New Size(Me.Width / 10, Me.Height / 10)
        Next

        Exit Sub

    End Sub

    Public Sub SELECCTARESTAURANT_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            sql.SetConnection(ConnectionString)
            impresora = Me.ObtieneParametro("txtImpresora")
            propina1 = gf.Val2(Me.ObtieneParametro("txtPropina1"))
            propina2 = gf.Val2(Me.ObtieneParametro("txtPropina2"))
            mesero = Me.ObtieneParametro("txtMesero")

            Dim objeto
            Dim _btn As Button

            ' Handlers are attached at run time, so only buttons sitting directly in the form's
            ' Controls collection reach Boton_Click.
            For Each objeto In Controls
                If TypeOf objeto Is Button Then
                    _btn = CType(objeto, Button)
                    AddHandler _btn.Click, AddressOf Boton_Click
                End If
            Next

            btnDesc1.Text = "0% (Sin descuento)"
            btnDesc2.Text = "20% de descuento"
            btnDesc3.Text = "50% de descuento"
            btnDesc4.Text = "100% de descuento"

            Dim v As Integer

            ' Alternates two background colours across the eight account buttons and hides them
            ' until llenaDatos shows those that have an account.
            For v = 1 To 8
                If Not bandera Then
                    Me.Controls.Item("btnVenta" & v).BackColor = Color.FromArgb(&H0, &HB8, &H94)
                    bandera = True
                Else
                    Me.Controls.Item("btnVenta" & v).BackColor = Color.FromArgb(&H16, &HA0, &H86)
                    bandera = False
                End If
                Me.Controls.Item("btnVenta" & v).Visible = False

            Next

            ' An empty step resets the scroll offset to 1 before the first fill.
            Me.llenaDatos("")

            Descuento = 0

        Catch ex As Exception
            Me.logErrorFile("Error en Load " & ex.ToString())
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Re-reads the table's unprinted accounts and lays them onto the eight account buttons. A
    ''' steps value of "" resets the offset, "left" raises it by one and "rigth" lowers it by one,
    ''' with no limit on either.
    ''' </summary>
    Public Sub llenaDatos(ByVal steps As String)
        Mesax = Convert.ToInt32(gf.Val2(Me.ObtieneParametro("Mesa")))
        Dim dt As DataTable = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesax & "'")
        sql.Reset()

        Dim dtX As DataTable = sql.SQLTable("SELECT comensal, importe FROM r_cuentasPorComensal WHERE mesa = '" & Mesax & "' AND impresa = 0") 'Aquello que no está impreso
        ' When unionmesa is not blank, the table is joined to another, and the accounts of both
        ' tables are listed together.
        If Me.cNull(dt.Rows(0)("unionmesa").ToString) <> "" Then
            dtX = sql.SQLTable("SELECT comensal, importe FROM r_cuentasPorComensal WHERE (mesa = '" & Mesax & "' OR mesa = '" & Replace(dt.Rows(0)("unionmesa").ToString(), "'", "''") & "') AND impresa = 0") 'Aquello que no está impreso
        End If
        ' With no unprinted accounts, the buttons and the offset stay as they were.
        If dtX.Rows.Count = 0 Then
            Exit Sub
        End If

        If steps = "" Then
            var = 1
        End If

        If steps = "left" Then
            var = var + 1
        End If

        If steps = "rigth" Then
            var = var - 1
        End If

        Dim v As Integer
        Dim x As Integer = 0

        For v = 1 To 8
            ' For example, with var = 2, button 1 gets x = -1 and is hidden, button 2 shows row 0
            ' and button 8 shows row 6. With var = 0, buttons 1 to 8 show rows 1 to 8.
            x = v - var
            If x < dtX.Rows.Count And x >= 0 Then
                If dtX.Rows.Count <> 0 Then
                    Me.Controls.Item("btnVenta" & v).Text = "Comensal: " & dtX.Rows(v - var)("comensal") & ", " & "" & vbCrLf & "" & "Importe: " & Format(gf.Val2(dtX.Rows(v - var)("importe")), "$##,##0.00")
                    Me.Controls.Item("btnVenta" & v).Visible = True
                End If
            Else
                Me.Controls.Item("btnVenta" & v).Text = ""
                Me.Controls.Item("btnVenta" & v).Visible = False
            End If
        Next

        Exit Sub

    End Sub

    ''' <summary>
    ''' Marks one diner's account as printed, stores the discount on it and counts the unprinted
    ''' accounts left. At zero the form is closed; the buttons are then refilled from the first
    ''' account.
    ''' </summary>
    Public Sub ActualizaTabla(ByVal Comensal As String, ByVal Descuento As Integer)
        Dim dt As DataTable
        If Comensal = "NADA" Then
            Exit Sub
        End If

        dt = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesax & "'")
        If Me.cNull(dt.Rows(0)("unionmesa").ToString) <> "" Then
            ' For joined tables, the diner number is updated in both tables and the remaining
            ' count covers both.
            sql.SQLExec("UPDATE r_cuentasPorComensal SET descuento = " & Descuento & ", impresa = 1 WHERE (mesa = '" & Mesax & "' OR mesa = '" & Replace(dt.Rows(0)("unionmesa").ToString(), "'", "''") & "') AND comensal = " & Val(Comensal)) 'Para cerrar todas las cuentas de la las mesas que están unidas
            dt = sql.SQLTable("SELECT COUNT(comensal) AS 'cuantas' FROM r_cuentasPorComensal WHERE (mesa = '" & Mesax & "' OR mesa = '" & Replace(dt.Rows(0)("unionmesa").ToString(), "'", "''") & "') AND impresa = 0") 'Mesa real unida
            'Esto siempre será par, ejemplo: 2 cuentas sin pagar por estar unidas dos mesas.
            'Más de una mesa unida no está contemplado
        Else
            sql.SQLExec("UPDATE r_cuentasPorComensal SET descuento = " & Descuento & ", impresa = 1 WHERE mesa = '" & Mesax & "' AND comensal = " & Val(Comensal))
            dt = sql.SQLTable("SELECT COUNT(comensal) AS 'cuantas' FROM r_cuentasPorComensal WHERE mesa = '" & Mesax & "' AND impresa = 0")
        End If
        If gf.Val2(dt.Rows(0)("cuantas")) = 0 Then
            Me.Close()
        End If
        Me.llenaDatos("")
        Exit Sub

    End Sub

    ''' <summary>
    ''' Fills and prints the bill report for one diner, or for the whole table when the diner number
    ''' is 0. It applies the given discount and the tip settings, then sends the report to the
    ''' printer configured for this station.
    ''' </summary>
    Public Sub imprimeCuenta(ByVal nComensal As String, ByVal Descuento As Integer)
        If nComensal = "NADA" Then
            Exit Sub
        End If

        Dim iComensales As Integer
        Dim dt As DataTable
        Dim dt2 As DataTable
        Dim dt3 As DataTable

        Dim recX As Object
        Dim rec As Object = New ReportesCLOUD

        Dim total As Decimal = 0

        Dim iPropina As Integer = 0
        Dim Cuentas As String = ""

        rec.LoadReport(AppPath & "\mrt\CuentaPorComensal.mrt")
        dt3 = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesax & "'")
        rec.limpiaDatos()
        rec.AddVariable("Empresa", "EMPRESA")
        rec.AddVariable("Mesax", Mesax)
        rec.AddVariable("Fecha", Now.ToString("dd/MM/yyyy"))
        rec.AddVariable("Mesero", mesero)
        rec.AddVariable("Comensal", nComensal)
        ' nComensal is text compared numerically, so " 3" selects one diner and "0" selects every
        ' order line. Each branch runs the same query twice: once into dt for the totals computed
        ' here and once as the report's Comandas data source.
        If nComensal = 0 Then
            If Me.cNull(dt3.Rows(0)("unionmesa").ToString) <> "" Then
                dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesax & "' OR mesa = '" & Replace(dt3.Rows(0)("unionmesa").ToString(), "'", "''") & "'")
                recX = rec.ReportQuery("Comandas", "SELECT * FROM r_comandas WHERE mesa = '" & Mesax & "' OR mesa = '" & Replace(dt3.Rows(0)("unionmesa").ToString(), "'", "''") & "'", ConnectionString)
            Else
                dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesax & "'")
                recX = rec.ReportQuery("Comandas", "SELECT * FROM r_comandas WHERE mesa = '" & Mesax & "'", ConnectionString)
            End If
        Else
            If Me.cNull(dt3.Rows(0)("unionmesa").ToString) <> "" Then
                dt = sql.SQLTable("SELECT * FROM r_comandas WHERE (mesa = '" & Mesax & "' OR mesa = '" & Replace(dt3.Rows(0)("unionmesa").ToString(), "'", "''") & "') AND comensal = " & nComensal)
                recX = rec.ReportQuery("Comandas", "SELECT * FROM r_comandas WHERE (mesa = '" & Mesax & "' OR mesa = '" & Replace(dt3.Rows(0)("unionmesa").ToString(), "'", "''") & "') AND comensal = " & nComensal, ConnectionString)
            Else
                dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesax & "' AND comensal = " & nComensal)
                recX = rec.ReportQuery("Comandas", "SELECT * FROM r_comandas WHERE mesa = '" & Mesax & "' AND comensal = " & nComensal, ConnectionString)
            End If
        End If

        total = 0
        ' Each order line is looked up in r_menu for its description, using the first matching
        ' row. When a discount is set, a discount note follows every line.
        For Each row As DataRow In dt.Rows
            dt2 = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = '" & Replace(row("articulo").ToString(), "'", "''") & "'")

            Cuentas = Cuentas & dt2.Rows(0)("descripcion1") & " :  " & "$" & Format(row("precio"), "##,##0.00") & vbCrLf
            If Descuento > 0 Then
                Cuentas = Cuentas & "Descuento aplicado: " & Descuento & "%" & vbCrLf
            End If
            total += row("precio")
        Next
        rec.AddVariable("s", Cuentas)
        rec.AddVariable("Importe", Format(total, "$##,##0.00"))
        ' For example, a subtotal of 200 with Descuento 20 shows a discount of $40.00 and leaves
        ' total at 160.
        If Descuento > 0 Then
            rec.AddVariable("Descuento", Format(Convert.ToDouble(total) * (Descuento / 100), "$##,##0.00"))
            total -= total * (gf.Val2(Descuento) / 100)
        Else
            rec.AddVariable("Descuento", Format(0, "$##,##0.00"))
        End If


        iPropina = 0

        If Me.cNull(dt3.Rows(0)("unionmesa").ToString) <> "" Then
            dt = sql.SQLTable("SELECT COUNT(DISTINCT comensal) AS 'cuantos' FROM r_comandas WHERE mesa = '" & Mesax & "' OR mesa = '" & Replace(dt3.Rows(0)("unionmesa").ToString().Trim, "'", "''") & "'")
        Else
            dt = sql.SQLTable("SELECT COUNT(DISTINCT comensal) AS 'cuantos' FROM r_comandas WHERE mesa = '" & Mesax & "'")
        End If
        ' Number of distinct diners with orders at the table, or at both joined tables, used to
        ' split the fixed tip.
        iComensales = Convert.ToInt32(gf.Val2(dt.Rows(0)("cuantos")))
        ' The tip applies only to a single diner's bill. For example, a total of 160 with propina1
        ' 10 gives 16. With propina1 0, propina2 90 and 4 diners, the result is 22.5, which the
        ' Integer iPropina rounds to even as 22.
        If nComensal <> 0 Then
            If propina1 <> 0 Then
                iPropina = total * (gf.Val2(propina1) / 100)
            Else
                iPropina = gf.Val2(propina2) / iComensales
            End If
            rec.AddVariable("Propina", Format(iPropina, "$##,##0.00"))
        End If

        ' The printed total is the discounted total plus the tip; for a whole-table bill the tip
        ' stays 0.
        rec.AddVariable("Total", Format(total + iPropina, "$##,##0.00"))
        rec.SincronizaDatos()

        ' The printer comes from the ImpFact column of this station's row in estaciones.
        dt2 = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Replace(Estacion, "'", "''") & "'")
        rec.PrintReport(dt2.Rows(0)("ImpFact").ToString.Trim, False)


        Exit Sub

    End Sub

    ''' <summary>
    ''' True for Nothing or an empty string, since Visual Basic treats Nothing as empty in a string
    ''' comparison; whitespace counts as not empty.
    ''' </summary>
    Public Function clEmpty(ByVal param As String) As Boolean
        Return (param = Nothing) Or (param = "")
    End Function

    ''' <summary>
    ''' Returns the trimmed text, or an empty string when dato is Nothing, because ToString then
    ''' throws and the catch supplies the blank.
    ''' </summary>
    Private Function cNull(ByVal dato As String) As String
        Dim nCadena As String

        Try
            nCadena = dato.ToString().Trim
        Catch
            nCadena = ""
        End Try

        Return nCadena

    End Function


    ''' <summary>
    ''' Returns one parameter's value from MyParameters, or an empty string when the string is empty
    ''' or the name is absent. For example, in "?Mesa=5?txtMesero=A", asking for Mesa returns 5, cut
    ''' at the next ?. Asking for txtMesero first skips the Mesa pair and then returns A, which runs
    ''' to the end of the string.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim MyParams As String = ""
        Dim lMore As Boolean = False
        Dim nParam As String = ""
        Dim iPosI As Integer = 0
        Dim iPosF As Integer = 0

        MyParams = Me.MyParameters
        lMore = True

        If Me.MyParameters = "" Then
            Return ""
        End If

        While lMore
            iPosI = MyParams.IndexOf("?")
            iPosF = MyParams.IndexOf("=")
            If iPosI >= 0 And iPosF >= 0 Then
                ' The name runs from just after the leading ? to just before the =. The length
                ' iPosF - 1 is correct because each pass starts with a ? at position 0.
                nParam = Mid(MyParams, iPosI + 2, iPosF - 1)
                If UCase(nParam) = UCase(strParametro) Then
                    lMore = False
                    iPosI = iPosF + 2
                    MyParams = Mid(MyParams, iPosI)
                    iPosF = MyParams.IndexOf("?")
                    If iPosF >= 0 Then
                        MyParams = Mid(MyParams, 1, iPosF)
                    End If
                Else
                    ' Skips past this name's = and then up to the next ?, so the following pass
                    ' again begins at a ?.
                    MyParams = Mid(MyParams, iPosF + 2)
                    iPosI = MyParams.IndexOf("?")
                    iPosF = MyParams.IndexOf("=")
                    If iPosI >= 0 And iPosF >= 0 Then
                        MyParams = Mid(MyParams, iPosI + 1)
                    Else
                        lMore = False
                        MyParams = ""
                    End If
                End If
            Else
                lMore = False
                MyParams = ""
            End If
        End While

        Return MyParams

    End Function

    ''' <summary>
    ''' Returns the 1-based position of searchChar within inputString, or 0 if it is absent,
    ''' matching case-sensitively; callers treat a nonzero result as true.
    ''' </summary>
    Public Function ClAt(ByVal searchChar As String,
     ByVal inputString As String) As Integer
        Return InStr(inputString, searchChar, CompareMethod.Binary)
    End Function

    ''' <summary>
    ''' Val yields a Double that is turned back into text for Int32.Parse. Whole numbers parse; a
    ''' fractional result makes Parse throw, which shows the exception in a message box and returns
    ''' 0.
    ''' </summary>
    Public Function Val3(ByVal s As Object) As Integer
        Dim rst As Integer

        Try
            'The Val function can handle strings, objects, etc. and return 
            'a number. Int32.Parse() accepts only numeric _
            '     strings and throws an exception if it finds anything else.

            rst = Int32.Parse(Val(s))

        Catch ex As Exception
            'Report any exception that occurred.
            MsgBox(ex.ToString())
            rst = 0
        End Try

        Return rst

    End Function

    ''' <summary>
    ''' Returns the text unchanged when it is already at least longitud characters long; otherwise
    ''' it pads the text on the right with spaces.
    ''' </summary>
    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String

        If Len(cadena) >= longitud Then
            Return cadena
        End If

        Return cadena.PadRight(longitud)

    End Function

    ''' <summary>
    ''' Shows a message by running the MENSAJE script, passing the text, an image number and a title
    ''' in the same ?name=value form that ObtieneParametro reads.
    ''' </summary>
    Private Sub MyMessage(ByVal mensaje As String)

        Me.EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
        Exit Sub

    End Sub

    ''' <summary>
    ''' Loads a script's source, date and references by name from formatosdelta over
    ''' scriptsConnectionString, runs it through SQLCloudTools and returns the script's return
    ''' value. An unknown name gives an empty string, and an exception comes back as text starting
    ''' with "Error: " instead of being thrown.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String,
                                     ByVal Uid As String, ByVal Estacion As String,
                                     ByVal CompileOnMemory As Boolean, ByVal MyParameters As String,
                                     Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim SendInfo As New SQLCloudV24.SQLCloudTools
            Dim dt As DataTable

            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", Me.scriptsConnectionString)  'Aquí obtiene los Scripts de la tabla de scriptsConnectionString
            If dt Is Nothing Or dt.Rows.Count = 0 Then
                Return ""
            End If
            If Referencias <> "" Then
                ' Caller references come first, joined with ; to the stored ones, in which {app}
                ' is replaced by AppPath.
                Referencias += ";" & Replace(dt.Rows(0).Item("referencias").ToString(), "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0).Item("referencias").ToString(), "{app}", AppPath)
            End If

            Dim strSource As String = dt.Rows(0).Item("codigo").ToString()
            Dim dtFecha As Date = CDate(dt.Rows(0).Item("usufecha").ToString())

            ' The run's own result is only written to the console; the caller receives
            ' getReturnValue.
            Console.WriteLine(SendInfo.RunAssembly(strSource, Procedimiento, dtFecha, Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", Me.scriptsConnectionString))
            Return SendInfo.getReturnValue
            'Se le envía un true para que lo ejecute en Memoria
            'Si se le envía false, se debe definir la Referencia (Que es un dll, y luego vendría el método)
        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function

    ''' <summary>
    ''' Appends a timestamped line to a log file in AppPath whose name ends in the current yyyyMMdd
    ''' date, then echoes the line to the console. A failed file write is ignored, so it does not
    ''' interrupt the caller.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        Dim logFile As String
        sData = sData & vbCrLf
        logFile = String.Format("{0}\Log SELECCTARESTAURANT{1:yyyyMMdd}.txt", AppPath, Now())

        Try
            File.AppendAllText(logFile, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)

        Exit Sub

    End Sub

End Class
