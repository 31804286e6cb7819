Imports System.IO
Imports SQLCloudV24

''' <summary>
''' Modal form that shows the pending sales of one table (Mesa) as up to eight buttons. From it the
''' user can scroll the list, print a ticket for one sale, or merge all of the table's pending sales
''' into one. When no pending sale is left for the table and its joined table, the table row is
''' reset and the form closes.
''' </summary>
Public Class MainClass

    ''' <summary>
    ''' EjecutaNetScript uses it for the formatosdelta lookup and passes it to RunAssembly. The
    ''' table reads and writes of this form go through ConnectionString instead.
    ''' </summary>
    Public scriptsConnectionString As String  ' La variable que sirve para accesar a SQLCloudCore y bajar de ahi los scripts necesario
    ''' <summary>
    ''' Must be set before the form loads, because the Load handler hands it to sql before any query
    ''' runs. It is also passed to ReportQuery and RunAssembly.
    ''' </summary>
    Public ConnectionString As String = "" ''Variabe que contiene la ruta de conexion
    ''' <summary>
    ''' Every read and write of r_ventasPorCobrar, r_mesas, partvta, ventas and estaciones in this
    ''' form goes through this object.
    ''' </summary>
    Public sql As New SQLServerTools

    Public sq As New SQLCloud
    Public gf As New GlobalFunctions

    Public AppPath As String = "" 'Ruta donde se esta ejecutando esta aplicacion
    ''' <summary>
    ''' Only forwarded to the scripts run by EjecutaNetScript, through MyMessage.
    ''' </summary>
    Public Uid As String = "" 'Valor de usuario que nos están pasando
    ''' <summary>
    ''' Selects the estaciones row whose pticket column names the printer in imprimeCuenta, and is
    ''' forwarded to the scripts.
    ''' </summary>
    Public Estacion As String = ""
    Public ReturnValue As String = "" 'El valor que me regresan, siempre es in json
    ''' <summary>
    ''' Read by ObtieneParametro, which expects pairs in the form "?Name=value?Name2=value2".
    ''' </summary>
    Public MyParameters As String = "" ''Estos son los parametros que nos estan pasando

    Public dtVPCobrar As DataTable
    Public bandera As Boolean = False
    ''' <summary>
    ''' llenaDatos declares its own local Descuento, so the discount shown on the buttons never
    ''' comes from this field.
    ''' </summary>
    Public Descuento As Integer = 0
    Public nVentas As String = ""
    ''' <summary>
    ''' Parsed from the "Mesa" parameter in the Load handler. Every query puts it inside quotes, so
    ''' it is compared as a text literal.
    ''' </summary>
    Public Mesa As Integer = 0
    ''' <summary>
    ''' Refilled on each llenaDatos call, ordered by venta, and includes the joined table's rows
    ''' when r_mesas.unionmesa is set.
    ''' </summary>
    Public dtVentasPC As DataTable
    ''' <summary>
    ''' Scroll offset used by llenaDatos: button i shows row i - var. It is reset to 1 by an empty
    ''' step and moved by one on "up" or "down", with no upper or lower limit.
    ''' </summary>
    Public var As Integer = 0

    ''' <summary>
    ''' Builds the controls and shows the form modally, so this call returns only after the form is
    ''' closed.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Merges the table's pending sales into the one with the lowest venta number, because the
    ''' query is ordered by venta. The other sales' line items are repointed to it, and their
    ''' pending and ventas rows are deleted. Example: pending 101, 105 and 107 for the table; 101 is
    ''' kept, partvta lines of 105 and 107 become venta 101, all three pending rows are removed, and
    ''' ventas rows 105 and 107 are deleted. Only rows with mesa = Mesa are read, so a joined
    ''' table's pending sales are not merged here.
    ''' </summary>
    Public Sub CobraEnUnaSolaVenta()
        ' False until the first row has been taken as the target sale.
        Dim bd As Boolean = False
        Dim dt As DataTable = sql.SQLTable("SELECT venta, importe FROM r_ventasPorCobrar WHERE mesa = '" & Mesa & "' ORDER BY venta")
        Dim Venta As Integer = 0
        For Each row As DataRow In dt.Rows
            If bd = False Then
                ' The first row, which is the lowest sale number, becomes the sale that all the
                ' others are folded into.
                Venta = Convert.ToInt32(gf.Val2(row("venta")))
                ' The target's own pending row is removed too, so after the loop no pending row of
                ' this table remains.
                sql.SQLExec("DELETE FROM r_ventasPorCobrar WHERE venta = " & Venta & " AND mesa = '" & Mesa & "'")
                bd = True
            Else
                ' Moves this sale's line items to the target before its ventas header row is
                ' deleted.
                sql.SQLExec("UPDATE partvta SET venta = " & Venta & " WHERE venta = " & gf.Val2(row("venta")))
                sql.SQLExec("DELETE FROM r_ventasPorCobrar WHERE venta = " & gf.Val2(row("venta")) & " AND mesa = '" & Mesa & "'")
                sql.SQLExec("DELETE FROM ventas WHERE venta = " & gf.Val2(row("venta")))
            End If
        Next
        ' Clears the discount on every line now under the target sale. If the table had no pending
        ' rows, Venta is still 0 and the statement targets venta = 0.
        sql.SQLExec("UPDATE partvta SET descuento = 0 WHERE venta = " & Venta)
        ' With 0, the delete in ActualizaTabla matches no real sale. Its recount then sees the
        ' emptied table and resets it.
        ActualizaTabla(0)
    End Sub

    ''' <summary>
    ''' Removes one sale from the pending list, then counts what remains for this table, plus the
    ''' joined table when one is set. At zero, both tables are set to LIMPIA, inactive, with no
    ''' waiter, their per-diner accounts are deleted and the form is closed. In every case
    ''' llenaDatos("") then redraws from the first position.
    ''' </summary>
    Public Sub ActualizaTabla(ByVal Venta As Integer)
        sql.SQLExec("DELETE FROM r_ventasPorCobrar WHERE venta = " & gf.Val2(Venta))
        ' Expects a r_mesas row for Mesa; with none, the Rows(0) reads below throw.
        Dim dtm As System.Data.DataTable = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesa & "'")
        Dim dt As System.Data.DataTable = sql.SQLTable("SELECT COUNT(venta) AS 'cuantas' FROM r_ventasPorCobrar WHERE mesa = '" & Mesa & "'")
        ' cNull trims, so a blank or whitespace-only unionmesa means the table is not joined to
        ' another.
        If Not cNull(dtm.Rows(0)("unionmesa").ToString) = "" Then
            ' The count is redone over both tables. Single quotes in unionmesa are doubled so the
            ' value stays inside the SQL literal.
            dt = sql.SQLTable("SELECT COUNT(venta) AS 'cuantas' FROM r_ventasPorCobrar WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(dtm.Rows(0)("unionmesa").ToString, "'", "''") & "')")
        End If
        ' Only when no pending sale is left anywhere on the table, or on the pair, are they freed.
        If gf.Val2(dt.Rows(0)("cuantas")) = 0 Then
            If Not cNull(dtm.Rows(0)("unionmesa").ToString) = "" Then
                sql.SQLExec("UPDATE r_mesas SET estado = 'LIMPIA', activa = 0, mesero = '' WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(dtm.Rows(0)("unionmesa").ToString, "'", "''") & "')")
                sql.SQLExec("DELETE FROM r_cuentasPorComensal WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(dtm.Rows(0)("unionmesa").ToString, "'", "''") & "')")
            Else
                sql.SQLExec("UPDATE r_mesas SET estado = 'LIMPIA', activa = 0, mesero = '' WHERE mesa = '" & Mesa & "'")
                sql.SQLExec("DELETE FROM r_cuentasPorComensal WHERE mesa = '" & Mesa & "'")
            End If
            ' Close does not leave this method, so llenaDatos below still runs. With no pending
            ' rows it returns at its empty check without touching the buttons.
            Me.Close()
        End If
        Dim dtVentas As Object = sql.SQLTable("SELECT venta, comensal, importe FROM r_ventasPorCobrar WHERE mesa = '" & Mesa & "'")
        ' An empty step resets var to 1, so after any charge the list starts again at the first
        ' button.
        llenaDatos("")
    End Sub

    ''' <summary>
    ''' Shared Click handler that the Load handler attaches to every top-level button. It branches
    ''' on the button's Name: scroll, merge, or charge and print one sale.
    ''' </summary>
    Private Sub Boton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim boton As Button = DirectCast(sender, Button)
        Dim Venta As Integer
        Select Case boton.Name
            Case "btnArriba"
                llenaDatos("up")
            Case "btnAbajo"
                llenaDatos("down")
            Case "btnCobrarEnUna"
                CobraEnUnaSolaVenta()
            Case Else
                ' clAt counts occurrences of "btnVenta" in the name, so btnVenta1 to btnVenta8
                ' give 1 and reach this branch.
                If Not clAt("btnVenta", boton.Name) = 0 Then
                    ' Reads the sale number back from the text llenaDatos wrote. For "Venta: 123,
                    ' ..." it takes the text between "Venta:" and the next comma and trims it,
                    ' which gives 123.
                    Dim ventaIndex As Object = Me.Controls(boton.Name).Text.IndexOf("Venta:")
                    ' A button with no "Venta:" in its text, such as an emptied one, leaves Venta
                    ' at 0.
                    If ventaIndex <> -1 Then
                        ventaIndex += "Venta:".Length
                        Dim ventaEndIndex As Integer = Me.Controls(boton.Name).Text.IndexOf(",", ventaIndex)
                        If ventaEndIndex <> -1 Then
                            Dim ventaStr As String = Me.Controls(boton.Name).Text.Substring(ventaIndex, ventaEndIndex - ventaIndex).Trim()
                            ' A failed parse leaves Venta at 0.
                            Integer.TryParse(ventaStr, Venta)
                        Else
                            Console.WriteLine("No se encontró la coma después de 'Venta:'")
                        End If
                    End If
                    ' The sale leaves the pending list, and the table may be freed, before its
                    ' ticket is printed.
                    ActualizaTabla(Venta)
                    imprimeCuenta(Venta)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Loads the report definition from ventasPendientes and clears its data. It then sets the
    ''' Empresa, estacion, Nombre_Cliente and FechaVenta variables, fills the "Ventas" source with
    ''' the sale's row, and prints only when ReportQuery answered "Ok.".
    ''' </summary>
    Public Sub imprimeCuenta(ByVal NVenta As Integer)
        Dim cloud As Object = New ReportesCLOUD
        cloud.LoadReportByString(ventasPendientes())
        cloud.limpiaDatos()
        cloud.AddVariable("Empresa", "EMPRESA")
        ' The report's estacion variable receives the table number, not Estacion.
        cloud.AddVariable("estacion", Mesa)
        cloud.AddVariable("Nombre_Cliente", "")
        ' The date is written day/month/year, for example 05/03 for the fifth of March, whatever
        ' the machine's culture.
        cloud.AddVariable("FechaVenta", Now.ToString("dd/MM/yyyy"))
        Dim ResultReport As Object

        ' The message script runs through EjecutaNetScript before the report is queried.
        MyMessage("Venta " & NVenta)

        ' Total adds importe, Impuesto and propina: 100 + 16 + 10 gives 126.
        ResultReport = cloud.ReportQuery("Ventas", "SELECT  venta,  f_emision AS 'Fecha' , cliente, usuhora, Usuario, (importe + Impuesto + propina) as 'Total' FROM ventas WHERE venta = '" & NVenta & "' ", ConnectionString)
        cloud.SincronizaDatos()
        ' Any other result skips printing without a message.
        If ResultReport = "Ok." Then
            ' Expects an estaciones row for Estacion; with none, the Rows(0) read below throws.
            ' The pticket value is trimmed before it is used as the printer name.
            Dim dtImpresoras As DataTable = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Replace(Estacion, "'", "''") & "'")
            Console.WriteLine("Imprimiendo cuenta...")
            cloud.PrintReport(dtImpresoras.Rows(0)("pticket").ToString.Trim, False)
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the connection is set before any query, handlers are attached, Mesa is read
    ''' from the parameters, and only then is the list filled.
    ''' </summary>
    Private Sub SELECTVENTARESYAURANT_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        sql.SetConnection(ConnectionString)

        ' Only controls directly on the form are walked, so a button inside a panel or other
        ' container gets no handler.
        For Each control As Object In Me.Controls
            If TypeOf control Is Button Then
                Dim Boton As Button = DirectCast(control, Button)
                AddHandler Boton.Click, AddressOf Boton_Click
            End If
        Next

        ' For MyParameters "?Mesa=12", ObtieneParametro returns "12" and Mesa becomes 12.
        Mesa = Convert.ToInt32(gf.Val2(ObtieneParametro("Mesa")))

        llenaDatos("")

    End Sub

    ''' <summary>
    ''' Fills btnVenta1 to btnVenta8 from the table's pending sales, joined table included. Button i
    ''' shows row i - var; the others are emptied and hidden. Any step other than "", "up" or "down"
    ''' keeps var as it is. Example with 3 rows: var 1 shows rows 0 to 2 on buttons 1 to 3. After
    ''' "up", var is 2 and rows 0 to 2 move to buttons 2 to 4. After "down" from 1, var is 0 and
    ''' buttons 1 and 2 show rows 1 and 2, leaving row 0 off screen.
    ''' </summary>
    Public Sub llenaDatos(ByVal steps As String)
        Dim Descuento As Integer = 0
        Dim dtm As System.Data.DataTable = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesa & "'")
        dtVentasPC = sql.SQLTable("SELECT venta, comensal, importe FROM r_ventasPorCobrar WHERE mesa = '" & Mesa & "' ORDER BY venta")
        If Not cNull(dtm.Rows(0)("unionmesa").ToString) = "" Then
            dtVentasPC = sql.SQLTable("SELECT venta, comensal, importe FROM r_ventasPorCobrar WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(dtm.Rows(0)("unionmesa").ToString, "'", "''") & "') ORDER BY venta")
        End If
        ' With no pending rows, the method returns before the loop, so the buttons keep whatever
        ' they showed before.
        If dtVentasPC.Rows.Count = 0 Then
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


        Dim look As Integer = 0
        Dim i As Integer = 1
        ' The body runs for i = 1 through 8, once per sale button.
        Do
            look = i - var
            If look < dtVentasPC.Rows.Count And look >= 0 Then
                If Not dtVentasPC.Rows.Count = 0 Then
                    Descuento = 0
                    ' The discount is looked up by this table and the row's comensal only, even
                    ' when the row belongs to the joined table. With no match it stays 0.
                    Dim dtDESC As DataTable = sql.SQLTable("SELECT descuento FROM r_cuentasPorComensal WHERE mesa = '" & Mesa & "' AND comensal = " & gf.Val2(dtVentasPC.Rows(i - var)("comensal")))
                    If dtDESC.Rows.Count > 0 Then
                        Descuento = Convert.ToInt32(gf.Val2(dtDESC.Rows(0)("descuento")))
                    End If

                    ' Boton_Click parses the number between "Venta:" and the first comma, so the
                    ' ", " right after the sale number must stay.
                    Me.Controls("btnVenta" & i).Text = "Venta: " & dtVentasPC.Rows(i - var)("venta") & ", " & ControlChars.NewLine &
                        "Comensal: " & dtVentasPC.Rows(i - var)("comensal") & ControlChars.NewLine &
                        "Importe sin desc: " & gf.Val2(dtVentasPC.Rows(i - var)("importe")) & ControlChars.NewLine &
                        "Descuento: " & Descuento & " %"

                    Me.Controls("btnVenta" & i).Visible = True
                End If
            Else
                ' Rows before the start or past the end leave their button empty and hidden.
                Me.Controls("btnVenta" & i).Text = ""
                Me.Controls("btnVenta" & i).Visible = False
            End If
            i = i + 1
        Loop While i <= 8
    End Sub

    ''' <summary>
    ''' In VB a String compared to Nothing is treated as "", so both tests match the same values.
    ''' </summary>
    Function clEmpty(ByVal param As String) As Boolean
        Return param = Nothing Or param = ""
    End Function
    ''' <summary>
    ''' Trims its argument. Nothing makes Trim throw, which is caught, so Nothing and
    ''' whitespace-only both come back as "".
    ''' </summary>
    Private Function cNull(ByVal dato As String) As String
        Dim s As String
        Try
            s = dato.Trim
        Catch
            s = ""
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Returns a fixed Base64 string constant, computed from nothing, which imprimeCuenta passes to
    ''' LoadReportByString as the report definition.
    ''' </summary>
    Function ventasPendientes()
        Const reportBase64 As String = "PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiIHN0YW5kYWxvbmU9InllcyI/Pg0KPFN0aVNlcmlhbGl6ZXIgdmVy" &
"c2lvbj0iMS4wMiIgdHlwZT0iTmV0IiBhcHBsaWNhdGlvbj0iU3RpUmVwb3J0Ij4NCiAgPERpY3Rpb25hcnkgUmVmPSIxIiB0eXBl" &
"PSJEaWN0aW9uYXJ5IiBpc0tleT0idHJ1ZSI+DQogICAgPEJ1c2luZXNzT2JqZWN0cyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAv" &
"Pg0KICAgIDxEYXRhYmFzZXMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICA8RGF0YVNvdXJjZXMgaXNMaXN0PSJ0cnVl" &
"IiBjb3VudD0iMSI+DQogICAgICA8VmVudGFzIFJlZj0iMiIgdHlwZT0iRGF0YVRhYmxlU291cmNlIiBpc0tleT0idHJ1ZSI+DQog" &
"ICAgICAgIDxBbGlhcz5WZW50YXM8L0FsaWFzPg0KICAgICAgICA8Q29sdW1ucyBpc0xpc3Q9InRydWUiIGNvdW50PSI2Ij4NCiAg" &
"ICAgICAgICA8dmFsdWU+dmVudGEsU3lzdGVtLkludDMyPC92YWx1ZT4NCiAgICAgICAgICA8dmFsdWU+RmVjaGEsU3lzdGVtLkRh" &
"dGVUaW1lPC92YWx1ZT4NCiAgICAgICAgICA8dmFsdWU+Y2xpZW50ZSxTeXN0ZW0uU3RyaW5nPC92YWx1ZT4NCiAgICAgICAgICA8" &
"dmFsdWU+dXN1aG9yYSxTeXN0ZW0uU3RyaW5nPC92YWx1ZT4NCiAgICAgICAgICA8dmFsdWU+VXN1YXJpbyxTeXN0ZW0uU3RyaW5n" &
"PC92YWx1ZT4NCiAgICAgICAgICA8dmFsdWU+VG90YWwsU3lzdGVtLkRvdWJsZTwvdmFsdWU+DQogICAgICAgIDwvQ29sdW1ucz4N" &
"CiAgICAgICAgPERpY3Rpb25hcnkgaXNSZWY9IjEiIC8+DQogICAgICAgIDxOYW1lPlZlbnRhczwvTmFtZT4NCiAgICAgICAgPE5h" &
"bWVJblNvdXJjZT5EYXRvc015QnVzaW5lc3MuVmVudGFzPC9OYW1lSW5Tb3VyY2U+DQogICAgICA8L1ZlbnRhcz4NCiAgICA8L0Rh" &
"dGFTb3VyY2VzPg0KICAgIDxSZWxhdGlvbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICA8UmVwb3J0IGlzUmVmPSIw" &
"IiAvPg0KICAgIDxWYXJpYWJsZXMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iNCI+DQogICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsRW1w" &
"cmVzYSxFbXByZXNhLFN5c3RlbS5TdHJpbmcsRU1QUkVTQV94MDAyQ19feDAwMjBfUy5BLl94MDAyMF9ERV94MDAyMF9DLlYuLEZh" &
"bHNlLEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxlc3RhY2lvbixlc3RhY2lvbixTeXN0ZW0uU3RyaW5n" &
"LEVTVEFDSU9OMDEsRmFsc2UsRmFsc2U8L3ZhbHVlPg0KICAgICAgPHZhbHVlPk15VmFyaWFibGVzLE5vbWJyZV9DbGllbnRlLE5v" &
"bWJyZV9DbGllbnRlLFN5c3RlbS5TdHJpbmcsLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxG" &
"ZWNoYVZlbnRhLEZlY2hhVmVudGEsU3lzdGVtLlN0cmluZywsRmFsc2UsRmFsc2U8L3ZhbHVlPg0KICAgIDwvVmFyaWFibGVzPg0K" &
"ICA8L0RpY3Rpb25hcnk+DQogIDxFbmdpbmVWZXJzaW9uPkVuZ2luZVYyPC9FbmdpbmVWZXJzaW9uPg0KICA8R2xvYmFsaXphdGlv" &
"blN0cmluZ3MgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgPE1ldGFUYWdzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+" &
"DQogIDxQYWdlcyBpc0xpc3Q9InRydWUiIGNvdW50PSIxIj4NCiAgICA8UGFnZTEgUmVmPSIzIiB0eXBlPSJQYWdlIiBpc0tleT0i" &
"dHJ1ZSI+DQogICAgICA8Qm9yZGVyPk5vbmU7QmxhY2s7MjtTb2xpZDtGYWxzZTs0O0JsYWNrPC9Cb3JkZXI+DQogICAgICA8QnJ1" &
"c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAgICAgPENvbXBvbmVudHMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMTYiPg0KICAgICAg" &
"ICA8VGV4dDEgUmVmPSI0IiB0eXBlPSJUZXh0IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgPEJydXNoPlRyYW5zcGFyZW50PC9C" &
"cnVzaD4NCiAgICAgICAgICA8Q2xpZW50UmVjdGFuZ2xlPjAsMCw2LDAuNDwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAgIDxD" &
"b25kaXRpb25zIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+DQogICAgICAgICAgPEZvbnQ+Q291cmllciBOZXcsODwvRm9udD4N" &
"CiAgICAgICAgICA8SG9yQWxpZ25tZW50PkNlbnRlcjwvSG9yQWxpZ25tZW50Pg0KICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8" &
"L01hcmdpbnM+DQogICAgICAgICAgPE5hbWU+VGV4dDE8L05hbWU+DQogICAgICAgICAgPFBhZ2UgaXNSZWY9IjMiIC8+DQogICAg" &
"ICAgICAgPFBhcmVudCBpc1JlZj0iMyIgLz4NCiAgICAgICAgICA8VGV4dD5DICBMICBJICBFICBOICBUICBFPC9UZXh0Pg0KICAg" &
"ICAgICAgIDxUZXh0QnJ1c2g+QmxhY2s8L1RleHRCcnVzaD4NCiAgICAgICAgICA8VHlwZT5FeHByZXNzaW9uPC9UeXBlPg0KICAg" &
"ICAgICAgIDxWZXJ0QWxpZ25tZW50PkNlbnRlcjwvVmVydEFsaWdubWVudD4NCiAgICAgICAgPC9UZXh0MT4NCiAgICAgICAgPFRl" &
"eHQyIFJlZj0iNSIgdHlwZT0iVGV4dCIgaXNLZXk9InRydWUiPg0KICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+" &
"DQogICAgICAgICAgPENsaWVudFJlY3RhbmdsZT4wLDAuNCw2LDAuNDwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAgIDxDb25k" &
"aXRpb25zIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+DQogICAgICAgICAgPEZvbnQ+Q291cmllciBOZXcsODwvRm9udD4NCiAg" &
"ICAgICAgICA8R3VpZD4yNmYwMDk5NzVkZDQ0NjA5OWJiNGUxZGY0YzZhOGY0MjwvR3VpZD4NCiAgICAgICAgICA8TWFyZ2lucz4w" &
"LDAsMCwwPC9NYXJnaW5zPg0KICAgICAgICAgIDxOYW1lPlRleHQyPC9OYW1lPg0KICAgICAgICAgIDxQYWdlIGlzUmVmPSIzIiAv" &
"Pg0KICAgICAgICAgIDxQYXJlbnQgaXNSZWY9IjMiIC8+DQogICAgICAgICAgPFRleHQ+e0VtcHJlc2F9PC9UZXh0Pg0KICAgICAg" &
"ICAgIDxUZXh0QnJ1c2g+QmxhY2s8L1RleHRCcnVzaD4NCiAgICAgICAgICA8VHlwZT5FeHByZXNzaW9uPC9UeXBlPg0KICAgICAg" &
"ICAgIDxWZXJ0QWxpZ25tZW50PkNlbnRlcjwvVmVydEFsaWdubWVudD4NCiAgICAgICAgPC9UZXh0Mj4NCiAgICAgICAgPFRleHQz" &
"IFJlZj0iNiIgdHlwZT0iVGV4dCIgaXNLZXk9InRydWUiPg0KICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQog" &
"ICAgICAgICAgPENsaWVudFJlY3RhbmdsZT4zLjYsMC44LDIuNCwwLjQ8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICA8Q29u" &
"ZGl0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgIDxGb250PkNvdXJpZXIgTmV3LDg8L0ZvbnQ+DQog" &
"ICAgICAgICAgPEd1aWQ+YmZkNzlmMWJjOTZkNGQ2MWE0NzUwMTY1MTY3Yzg4MzI8L0d1aWQ+DQogICAgICAgICAgPE1hcmdpbnM+" &
"MCwwLDAsMDwvTWFyZ2lucz4NCiAgICAgICAgICA8TmFtZT5UZXh0MzwvTmFtZT4NCiAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIg" &
"Lz4NCiAgICAgICAgICA8UGFyZW50IGlzUmVmPSIzIiAvPg0KICAgICAgICAgIDxUZXh0PntWZW50YXMudXN1aG9yYX08L1RleHQ+" &
"DQogICAgICAgICAgPFRleHRCcnVzaD5CbGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgIDxUeXBlPkV4cHJlc3Npb248L1R5cGU+" &
"DQogICAgICAgICAgPFZlcnRBbGlnbm1lbnQ+Q2VudGVyPC9WZXJ0QWxpZ25tZW50Pg0KICAgICAgICA8L1RleHQzPg0KICAgICAg" &
"ICA8VGV4dDQgUmVmPSI3IiB0eXBlPSJUZXh0IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgPEJydXNoPlRyYW5zcGFyZW50PC9C" &
"cnVzaD4NCiAgICAgICAgICA8Q2xpZW50UmVjdGFuZ2xlPjIuNiwwLjgsMSwwLjQ8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAg" &
"ICA8Q29uZGl0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgIDxGb250PkNvdXJpZXIgTmV3LDg8L0Zv" &
"bnQ+DQogICAgICAgICAgPEd1aWQ+NzRiNmI5ZDM3YTdhNDQ5ZDk3ZWI0OTE0YTk3NWE5ZTI8L0d1aWQ+DQogICAgICAgICAgPEhv" &
"ckFsaWdubWVudD5SaWdodDwvSG9yQWxpZ25tZW50Pg0KICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8L01hcmdpbnM+DQogICAg" &
"ICAgICAgPE5hbWU+VGV4dDQ8L05hbWU+DQogICAgICAgICAgPFBhZ2UgaXNSZWY9IjMiIC8+DQogICAgICAgICAgPFBhcmVudCBp" &
"c1JlZj0iMyIgLz4NCiAgICAgICAgICA8VGV4dD5Ib3JhOjwvVGV4dD4NCiAgICAgICAgICA8VGV4dEJydXNoPkJsYWNrPC9UZXh0" &
"QnJ1c2g+DQogICAgICAgICAgPFR5cGU+RXhwcmVzc2lvbjwvVHlwZT4NCiAgICAgICAgICA8VmVydEFsaWdubWVudD5DZW50ZXI8" &
"L1ZlcnRBbGlnbm1lbnQ+DQogICAgICAgIDwvVGV4dDQ+DQogICAgICAgIDxUZXh0NSBSZWY9IjgiIHR5cGU9IlRleHQiIGlzS2V5" &
"PSJ0cnVlIj4NCiAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAgICAgICAgIDxDbGllbnRSZWN0YW5nbGU+" &
"MCwwLjgsMi42LDAuNDwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAgIDxDb25kaXRpb25zIGlzTGlzdD0idHJ1ZSIgY291bnQ9" &
"IjAiIC8+DQogICAgICAgICAgPEZvbnQ+Q291cmllciBOZXcsODwvRm9udD4NCiAgICAgICAgICA8R3VpZD4zNTRmNmRlMzk4ZDQ0" &
"ZjI2OTRiOGMxY2JjM2Q4Yjc2NTwvR3VpZD4NCiAgICAgICAgICA8TWFyZ2lucz4wLDAsMCwwPC9NYXJnaW5zPg0KICAgICAgICAg" &
"IDxOYW1lPlRleHQ1PC9OYW1lPg0KICAgICAgICAgIDxQYWdlIGlzUmVmPSIzIiAvPg0KICAgICAgICAgIDxQYXJlbnQgaXNSZWY9" &
"IjMiIC8+DQogICAgICAgICAgPFRleHQ+e0ZlY2hhVmVudGF9PC9UZXh0Pg0KICAgICAgICAgIDxUZXh0QnJ1c2g+QmxhY2s8L1Rl" &
"eHRCcnVzaD4NCiAgICAgICAgICA8VHlwZT5FeHByZXNzaW9uPC9UeXBlPg0KICAgICAgICAgIDxWZXJ0QWxpZ25tZW50PkNlbnRl" &
"cjwvVmVydEFsaWdubWVudD4NCiAgICAgICAgPC9UZXh0NT4NCiAgICAgICAgPFRleHQ3IFJlZj0iOSIgdHlwZT0iVGV4dCIgaXNL" &
"ZXk9InRydWUiPg0KICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAgICAgPENsaWVudFJlY3Rhbmds" &
"ZT4xLjgsMS42LDQuMiwwLjQ8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICA8Q29uZGl0aW9ucyBpc0xpc3Q9InRydWUiIGNv" &
"dW50PSIwIiAvPg0KICAgICAgICAgIDxGb250PkNvdXJpZXIgTmV3LDg8L0ZvbnQ+DQogICAgICAgICAgPEd1aWQ+OWQ3ODkyNGVk" &
"YjNkNGU0NTg1NzY2MTIyYTM0NjU3YmM8L0d1aWQ+DQogICAgICAgICAgPE1hcmdpbnM+MCwwLDAsMDwvTWFyZ2lucz4NCiAgICAg" &
"ICAgICA8TmFtZT5UZXh0NzwvTmFtZT4NCiAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICA8UGFyZW50IGlz" &
"UmVmPSIzIiAvPg0KICAgICAgICAgIDxUZXh0PntOb21icmVfQ2xpZW50ZX08L1RleHQ+DQogICAgICAgICAgPFRleHRCcnVzaD5C" &
"bGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgIDxUeXBlPkV4cHJlc3Npb248L1R5cGU+DQogICAgICAgICAgPFZlcnRBbGlnbm1l" &
"bnQ+Q2VudGVyPC9WZXJ0QWxpZ25tZW50Pg0KICAgICAgICA8L1RleHQ3Pg0KICAgICAgICA8VGV4dDYgUmVmPSIxMCIgdHlwZT0i" &
"VGV4dCIgaXNLZXk9InRydWUiPg0KICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAgICAgPENsaWVu" &
"dFJlY3RhbmdsZT4wLDEuNiwxLjgsMC40PC9DbGllbnRSZWN0YW5nbGU+DQogICAgICAgICAgPENvbmRpdGlvbnMgaXNMaXN0PSJ0" &
"cnVlIiBjb3VudD0iMCIgLz4NCiAgICAgICAgICA8Rm9udD5Db3VyaWVyIE5ldyw4PC9Gb250Pg0KICAgICAgICAgIDxHdWlkPjhi" &
"YWEzMTRmZmUxNDQ5NGRhY2RmZWFiYjc2OTc2ZTBlPC9HdWlkPg0KICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8L01hcmdpbnM+" &
"DQogICAgICAgICAgPE5hbWU+VGV4dDY8L05hbWU+DQogICAgICAgICAgPFBhZ2UgaXNSZWY9IjMiIC8+DQogICAgICAgICAgPFBh" &
"cmVudCBpc1JlZj0iMyIgLz4NCiAgICAgICAgICA8VGV4dD57VmVudGFzLmNsaWVudGV9PC9UZXh0Pg0KICAgICAgICAgIDxUZXh0" &
"QnJ1c2g+QmxhY2s8L1RleHRCcnVzaD4NCiAgICAgICAgICA8VHlwZT5FeHByZXNzaW9uPC9UeXBlPg0KICAgICAgICAgIDxWZXJ0" &
"QWxpZ25tZW50PkNlbnRlcjwvVmVydEFsaWdubWVudD4NCiAgICAgICAgPC9UZXh0Nj4NCiAgICAgICAgPFRleHQ4IFJlZj0iMTEi" &
"IHR5cGU9IlRleHQiIGlzS2V5PSJ0cnVlIj4NCiAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAgICAgICAg" &
"IDxDbGllbnRSZWN0YW5nbGU+MCwyLDEuMiwwLjQ8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICA8Q29uZGl0aW9ucyBpc0xp" &
"c3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgIDxGb250PkNvdXJpZXIgTmV3LDg8L0ZvbnQ+DQogICAgICAgICAgPEd1" &
"aWQ+YWYyYzg1Y2E3OWZkNGM5ODk0Yjg0ZTY2NGE0YTcyY2Y8L0d1aWQ+DQogICAgICAgICAgPE1hcmdpbnM+MCwwLDAsMDwvTWFy" &
"Z2lucz4NCiAgICAgICAgICA8TmFtZT5UZXh0ODwvTmFtZT4NCiAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAgICAgICAg" &
"ICA8UGFyZW50IGlzUmVmPSIzIiAvPg0KICAgICAgICAgIDxUZXh0PlRpY2tldDo8L1RleHQ+DQogICAgICAgICAgPFRleHRCcnVz" &
"aD5CbGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgIDxUeXBlPkV4cHJlc3Npb248L1R5cGU+DQogICAgICAgICAgPFZlcnRBbGln" &
"bm1lbnQ+Q2VudGVyPC9WZXJ0QWxpZ25tZW50Pg0KICAgICAgICA8L1RleHQ4Pg0KICAgICAgICA8VGV4dDkgUmVmPSIxMiIgdHlw" &
"ZT0iVGV4dCIgaXNLZXk9InRydWUiPg0KICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAgICAgPENs" &
"aWVudFJlY3RhbmdsZT4xLjIsMiwxLjQsMC40PC9DbGllbnRSZWN0YW5nbGU+DQogICAgICAgICAgPENvbmRpdGlvbnMgaXNMaXN0" &
"PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICAgICAgICA8Rm9udD5Db3VyaWVyIE5ldyw4PC9Gb250Pg0KICAgICAgICAgIDxHdWlk" &
"PmNiYzQyOThkMmMwMjQ1ZWViMzRlOWIxN2JlYmM5NTk4PC9HdWlkPg0KICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8L01hcmdp" &
"bnM+DQogICAgICAgICAgPE5hbWU+VGV4dDk8L05hbWU+DQogICAgICAgICAgPFBhZ2UgaXNSZWY9IjMiIC8+DQogICAgICAgICAg" &
"PFBhcmVudCBpc1JlZj0iMyIgLz4NCiAgICAgICAgICA8VGV4dD57VmVudGFzLnZlbnRhfTwvVGV4dD4NCiAgICAgICAgICA8VGV4" &
"dEJydXNoPkJsYWNrPC9UZXh0QnJ1c2g+DQogICAgICAgICAgPFR5cGU+RXhwcmVzc2lvbjwvVHlwZT4NCiAgICAgICAgICA8VmVy" &
"dEFsaWdubWVudD5DZW50ZXI8L1ZlcnRBbGlnbm1lbnQ+DQogICAgICAgIDwvVGV4dDk+DQogICAgICAgIDxUZXh0MTAgUmVmPSIx" &
"MyIgdHlwZT0iVGV4dCIgaXNLZXk9InRydWUiPg0KICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAg" &
"ICAgPENsaWVudFJlY3RhbmdsZT4yLjYsMiwxLjYsMC40PC9DbGllbnRSZWN0YW5nbGU+DQogICAgICAgICAgPENvbmRpdGlvbnMg" &
"aXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICAgICAgICA8Rm9udD5Db3VyaWVyIE5ldyw4PC9Gb250Pg0KICAgICAgICAg" &
"IDxHdWlkPjdjZjg3YTY5YTc4YjRmYWU4NTRhMTYzMmE0ZGRhN2M4PC9HdWlkPg0KICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8" &
"L01hcmdpbnM+DQogICAgICAgICAgPE5hbWU+VGV4dDEwPC9OYW1lPg0KICAgICAgICAgIDxQYWdlIGlzUmVmPSIzIiAvPg0KICAg" &
"ICAgICAgIDxQYXJlbnQgaXNSZWY9IjMiIC8+DQogICAgICAgICAgPFRleHQ+RXN0YWNpw7NuOjwvVGV4dD4NCiAgICAgICAgICA8" &
"VGV4dEJydXNoPkJsYWNrPC9UZXh0QnJ1c2g+DQogICAgICAgICAgPFR5cGU+RXhwcmVzc2lvbjwvVHlwZT4NCiAgICAgICAgICA8" &
"VmVydEFsaWdubWVudD5DZW50ZXI8L1ZlcnRBbGlnbm1lbnQ+DQogICAgICAgIDwvVGV4dDEwPg0KICAgICAgICA8VGV4dDExIFJl" &
"Zj0iMTQiIHR5cGU9IlRleHQiIGlzS2V5PSJ0cnVlIj4NCiAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAg" &
"ICAgICAgIDxDbGllbnRSZWN0YW5nbGU+NC4yLDIsMS44LDAuNDwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAgIDxDb25kaXRp" &
"b25zIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+DQogICAgICAgICAgPEZvbnQ+Q291cmllciBOZXcsODwvRm9udD4NCiAgICAg" &
"ICAgICA8R3VpZD4yMjUzMGQzNDliNDM0Mjk0YmJmZGI5YWIxOGVhYWNlYzwvR3VpZD4NCiAgICAgICAgICA8TWFyZ2lucz4wLDAs" &
"MCwwPC9NYXJnaW5zPg0KICAgICAgICAgIDxOYW1lPlRleHQxMTwvTmFtZT4NCiAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4N" &
"CiAgICAgICAgICA8UGFyZW50IGlzUmVmPSIzIiAvPg0KICAgICAgICAgIDxUZXh0Pntlc3RhY2lvbn08L1RleHQ+DQogICAgICAg" &
"ICAgPFRleHRCcnVzaD5CbGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgIDxUeXBlPkV4cHJlc3Npb248L1R5cGU+DQogICAgICAg" &
"ICAgPFZlcnRBbGlnbm1lbnQ+Q2VudGVyPC9WZXJ0QWxpZ25tZW50Pg0KICAgICAgICA8L1RleHQxMT4NCiAgICAgICAgPFRleHQx" &
"MiBSZWY9IjE1IiB0eXBlPSJUZXh0IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgPEJydXNoPlRyYW5zcGFyZW50PC9CcnVzaD4N" &
"CiAgICAgICAgICA8Q2xpZW50UmVjdGFuZ2xlPjAsMi40LDYsMTwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAgIDxDb25kaXRp" &
"b25zIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+DQogICAgICAgICAgPEZvbnQ+Q291cmllciBOZXcsMTAsQm9sZDwvRm9udD4N" &
"CiAgICAgICAgICA8R3VpZD5lNzgwMWVmYWE2YTY0YmI0OWNmMzhiZGYxNmU2YTQ2OTwvR3VpZD4NCiAgICAgICAgICA8SG9yQWxp" &
"Z25tZW50PkNlbnRlcjwvSG9yQWxpZ25tZW50Pg0KICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8L01hcmdpbnM+DQogICAgICAg" &
"ICAgPE5hbWU+VGV4dDEyPC9OYW1lPg0KICAgICAgICAgIDxQYWdlIGlzUmVmPSIzIiAvPg0KICAgICAgICAgIDxQYXJlbnQgaXNS" &
"ZWY9IjMiIC8+DQogICAgICAgICAgPFRleHQ+KlZQWntWZW50YXMudmVudGF9KjwvVGV4dD4NCiAgICAgICAgICA8VGV4dEJydXNo" &
"PkJsYWNrPC9UZXh0QnJ1c2g+DQogICAgICAgICAgPFR5cGU+RXhwcmVzc2lvbjwvVHlwZT4NCiAgICAgICAgICA8VmVydEFsaWdu" &
"bWVudD5DZW50ZXI8L1ZlcnRBbGlnbm1lbnQ+DQogICAgICAgIDwvVGV4dDEyPg0KICAgICAgICA8QmFyQ29kZTEgUmVmPSIxNiIg" &
"dHlwZT0iU3RpbXVsc29mdC5SZXBvcnQuQmFyQ29kZXMuU3RpQmFyQ29kZSIgaXNLZXk9InRydWUiPg0KICAgICAgICAgIDxCYWNr" &
"Q29sb3I+VHJhbnNwYXJlbnQ8L0JhY2tDb2xvcj4NCiAgICAgICAgICA8QmFyQ29kZVR5cGUgUmVmPSIxNyIgdHlwZT0iU3RpbXVs" &
"c29mdC5SZXBvcnQuQmFyQ29kZXMuU3RpQ29kZTkzQmFyQ29kZVR5cGUiIGlzS2V5PSJ0cnVlIiAvPg0KICAgICAgICAgIDxDbGll" &
"bnRSZWN0YW5nbGU+MCwzLjQsNiwxLjg8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICA8Q29kZT5WUFp7VmVudGFzLnZlbnRh" &
"fTwvQ29kZT4NCiAgICAgICAgICA8Q29uZGl0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgIDxGb250" &
"PkFyaWFsLDgsQm9sZCxQaXhlbDwvRm9udD4NCiAgICAgICAgICA8Rm9yZUNvbG9yPkJsYWNrPC9Gb3JlQ29sb3I+DQogICAgICAg" &
"ICAgPEhvckFsaWdubWVudD5DZW50ZXI8L0hvckFsaWdubWVudD4NCiAgICAgICAgICA8TmFtZT5CYXJDb2RlMTwvTmFtZT4NCiAg" &
"ICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICA8UGFyZW50IGlzUmVmPSIzIiAvPg0KICAgICAgICAgIDxWZXJ0" &
"QWxpZ25tZW50PkNlbnRlcjwvVmVydEFsaWdubWVudD4NCiAgICAgICAgPC9CYXJDb2RlMT4NCiAgICAgICAgPFRleHQxMyBSZWY9" &
"IjE4IiB0eXBlPSJUZXh0IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgPEJydXNoPlRyYW5zcGFyZW50PC9CcnVzaD4NCiAgICAg" &
"ICAgICA8Q2xpZW50UmVjdGFuZ2xlPjAsMS4yLDEuOCwwLjQ8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICA8Q29uZGl0aW9u" &
"cyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgIDxGb250PkNvdXJpZXIgTmV3LDg8L0ZvbnQ+DQogICAgICAg" &
"ICAgPEd1aWQ+YTFiNWJiNDI5NTM2NGIyZmE0ZTAzNmJkYWUyNjdhNTg8L0d1aWQ+DQogICAgICAgICAgPE1hcmdpbnM+MCwwLDAs" &
"MDwvTWFyZ2lucz4NCiAgICAgICAgICA8TmFtZT5UZXh0MTM8L05hbWU+DQogICAgICAgICAgPFBhZ2UgaXNSZWY9IjMiIC8+DQog" &
"ICAgICAgICAgPFBhcmVudCBpc1JlZj0iMyIgLz4NCiAgICAgICAgICA8VGV4dD5WZW5kZWRvcjo8L1RleHQ+DQogICAgICAgICAg" &
"PFRleHRCcnVzaD5CbGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgIDxUeXBlPkV4cHJlc3Npb248L1R5cGU+DQogICAgICAgICAg" &
"PFZlcnRBbGlnbm1lbnQ+Q2VudGVyPC9WZXJ0QWxpZ25tZW50Pg0KICAgICAgICA8L1RleHQxMz4NCiAgICAgICAgPFRleHQxNCBS" &
"ZWY9IjE5IiB0eXBlPSJUZXh0IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgPEJydXNoPlRyYW5zcGFyZW50PC9CcnVzaD4NCiAg" &
"ICAgICAgICA8Q2xpZW50UmVjdGFuZ2xlPjEuOCwxLjIsNC4yLDAuNDwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAgIDxDb25k" &
"aXRpb25zIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+DQogICAgICAgICAgPEZvbnQ+Q291cmllciBOZXcsODwvRm9udD4NCiAg" &
"ICAgICAgICA8R3VpZD4zZjNiZGVmZDdiYTU0MDUzOWYzNTI3MDVmZmYzYTlkMzwvR3VpZD4NCiAgICAgICAgICA8TWFyZ2lucz4w" &
"LDAsMCwwPC9NYXJnaW5zPg0KICAgICAgICAgIDxOYW1lPlRleHQxNDwvTmFtZT4NCiAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIg" &
"Lz4NCiAgICAgICAgICA8UGFyZW50IGlzUmVmPSIzIiAvPg0KICAgICAgICAgIDxUZXh0PntWZW50YXMuVXN1YXJpb308L1RleHQ+" &
"DQogICAgICAgICAgPFRleHRCcnVzaD5CbGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgIDxUeXBlPkV4cHJlc3Npb248L1R5cGU+" &
"DQogICAgICAgICAgPFZlcnRBbGlnbm1lbnQ+Q2VudGVyPC9WZXJ0QWxpZ25tZW50Pg0KICAgICAgICA8L1RleHQxND4NCiAgICAg" &
"ICAgPFRleHQxNSBSZWY9IjIwIiB0eXBlPSJUZXh0IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgPEJydXNoPlRyYW5zcGFyZW50" &
"PC9CcnVzaD4NCiAgICAgICAgICA8Q2xpZW50UmVjdGFuZ2xlPjAsNSw2LDAuODwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAg" &
"IDxDb25kaXRpb25zIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+DQogICAgICAgICAgPEZvbnQ+Q291cmllciBOZXcsMTIsQm9s" &
"ZDwvRm9udD4NCiAgICAgICAgICA8R3VpZD41NTFiZWViYjFhNzA0MGI4YjlhNzM4MTA1ZjMwMDgyNjwvR3VpZD4NCiAgICAgICAg" &
"ICA8SG9yQWxpZ25tZW50PkNlbnRlcjwvSG9yQWxpZ25tZW50Pg0KICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8L01hcmdpbnM+" &
"DQogICAgICAgICAgPE5hbWU+VGV4dDE1PC9OYW1lPg0KICAgICAgICAgIDxQYWdlIGlzUmVmPSIzIiAvPg0KICAgICAgICAgIDxQ" &
"YXJlbnQgaXNSZWY9IjMiIC8+DQogICAgICAgICAgPFRleHQ+e1ZlbnRhcy5Ub3RhbH08L1RleHQ+DQogICAgICAgICAgPFRleHRC" &
"cnVzaD5CbGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgIDxUZXh0Rm9ybWF0IFJlZj0iMjEiIHR5cGU9IkN1cnJlbmN5Rm9ybWF0" &
"IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgICA8R3JvdXBTZXBhcmF0b3I+LDwvR3JvdXBTZXBhcmF0b3I+DQogICAgICAgICAg" &
"ICA8TmVnYXRpdmVQYXR0ZXJuPjE8L05lZ2F0aXZlUGF0dGVybj4NCiAgICAgICAgICAgIDxQb3NpdGl2ZVBhdHRlcm4+MDwvUG9z" &
"aXRpdmVQYXR0ZXJuPg0KICAgICAgICAgICAgPFVzZUxvY2FsU2V0dGluZz5GYWxzZTwvVXNlTG9jYWxTZXR0aW5nPg0KICAgICAg" &
"ICAgIDwvVGV4dEZvcm1hdD4NCiAgICAgICAgICA8VHlwZT5EYXRhQ29sdW1uPC9UeXBlPg0KICAgICAgICAgIDxWZXJ0QWxpZ25t" &
"ZW50PkNlbnRlcjwvVmVydEFsaWdubWVudD4NCiAgICAgICAgPC9UZXh0MTU+DQogICAgICA8L0NvbXBvbmVudHM+DQogICAgICA8" &
"Q29uZGl0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgPEd1aWQ+NTNkOTcyMDZmMTVkNGQzNjg1Y2QzODYw" &
"NzRlNzdlNjI8L0d1aWQ+DQogICAgICA8TWFyZ2lucz4wLjUsMC41LDAuNSwwLjU8L01hcmdpbnM+DQogICAgICA8TmFtZT5QYWdl" &
"MTwvTmFtZT4NCiAgICAgIDxQYWdlSGVpZ2h0Pjc8L1BhZ2VIZWlnaHQ+DQogICAgICA8UGFnZVdpZHRoPjc8L1BhZ2VXaWR0aD4N" &
"CiAgICAgIDxSZXBvcnQgaXNSZWY9IjAiIC8+DQogICAgICA8V2F0ZXJtYXJrIFJlZj0iMjIiIHR5cGU9IlN0aW11bHNvZnQuUmVw" &
"b3J0LkNvbXBvbmVudHMuU3RpV2F0ZXJtYXJrIiBpc0tleT0idHJ1ZSI+DQogICAgICAgIDxGb250PkFyaWFsLDEwMDwvRm9udD4N" &
"CiAgICAgICAgPFRleHRCcnVzaD5bNTA6MDowOjBdPC9UZXh0QnJ1c2g+DQogICAgICA8L1dhdGVybWFyaz4NCiAgICA8L1BhZ2Ux" &
"Pg0KICA8L1BhZ2VzPg0KICA8UHJpbnRlclNldHRpbmdzIFJlZj0iMjMiIHR5cGU9IlN0aW11bHNvZnQuUmVwb3J0LlByaW50LlN0" &
"aVByaW50ZXJTZXR0aW5ncyIgaXNLZXk9InRydWUiIC8+DQogIDxSZWZlcmVuY2VkQXNzZW1ibGllcyBpc0xpc3Q9InRydWUiIGNv" &
"dW50PSI4Ij4NCiAgICA8dmFsdWU+U3lzdGVtLkRsbDwvdmFsdWU+DQogICAgPHZhbHVlPlN5c3RlbS5EcmF3aW5nLkRsbDwvdmFs" &
"dWU+DQogICAgPHZhbHVlPlN5c3RlbS5XaW5kb3dzLkZvcm1zLkRsbDwvdmFsdWU+DQogICAgPHZhbHVlPlN5c3RlbS5EYXRhLkRs" &
"bDwvdmFsdWU+DQogICAgPHZhbHVlPlN5c3RlbS5YbWwuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3RpbXVsc29mdC5Db250cm9s" &
"cy5EbGw8L3ZhbHVlPg0KICAgIDx2YWx1ZT5TdGltdWxzb2Z0LkJhc2UuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3RpbXVsc29m" &
"dC5SZXBvcnQuRGxsPC92YWx1ZT4NCiAgPC9SZWZlcmVuY2VkQXNzZW1ibGllcz4NCiAgPFJlcG9ydEFsaWFzPlJlcG9ydDwvUmVw" &
"b3J0QWxpYXM+DQogIDxSZXBvcnRDYWNoZU1vZGU+T248L1JlcG9ydENhY2hlTW9kZT4NCiAgPFJlcG9ydENoYW5nZWQ+Mi8xOS8y" &
"MDIwIDU6NTk6MDkgUE08L1JlcG9ydENoYW5nZWQ+DQogIDxSZXBvcnRDcmVhdGVkPjExLzE4LzIwMTkgNjoyODo1NSBQTTwvUmVw" &
"b3J0Q3JlYXRlZD4NCiAgPFJlcG9ydEZpbGUgLz4NCiAgPFJlcG9ydEd1aWQ+ZGZiNTFlYTQ5NjAwNDIxYmI4OWRjMzUwZDg3ZWJh" &
"Mjc8L1JlcG9ydEd1aWQ+DQogIDxSZXBvcnROYW1lPlJlcG9ydDwvUmVwb3J0TmFtZT4NCiAgPFJlcG9ydFVuaXQ+Q2VudGltZXRl" &
"cnM8L1JlcG9ydFVuaXQ+DQogIDxSZXBvcnRWZXJzaW9uPjIwMTUuMS4wPC9SZXBvcnRWZXJzaW9uPg0KICA8U2NyaXB0PnVzaW5n" &
"IFN5c3RlbTsNCnVzaW5nIFN5c3RlbS5EcmF3aW5nOw0KdXNpbmcgU3lzdGVtLldpbmRvd3MuRm9ybXM7DQp1c2luZyBTeXN0ZW0u" &
"RGF0YTsNCnVzaW5nIFN0aW11bHNvZnQuQ29udHJvbHM7DQp1c2luZyBTdGltdWxzb2Z0LkJhc2UuRHJhd2luZzsNCnVzaW5nIFN0" &
"aW11bHNvZnQuUmVwb3J0Ow0KdXNpbmcgU3RpbXVsc29mdC5SZXBvcnQuRGlhbG9nczsNCnVzaW5nIFN0aW11bHNvZnQuUmVwb3J0" &
"LkNvbXBvbmVudHM7DQoNCm5hbWVzcGFjZSBSZXBvcnRzDQp7DQogICAgcHVibGljIGNsYXNzIFJlcG9ydCA6IFN0aW11bHNvZnQu" &
"UmVwb3J0LlN0aVJlcG9ydA0KICAgIHsNCiAgICAgICAgcHVibGljIFJlcG9ydCgpICAgICAgICB7DQogICAgICAgICAgICB0aGlz" &
"LkluaXRpYWxpemVDb21wb25lbnQoKTsNCiAgICAgICAgfQ0KDQogICAgICAgICNyZWdpb24gU3RpUmVwb3J0IERlc2lnbmVyIGdl" &
"bmVyYXRlZCBjb2RlIC0gZG8gbm90IG1vZGlmeQ0KCQkjZW5kcmVnaW9uIFN0aVJlcG9ydCBEZXNpZ25lciBnZW5lcmF0ZWQgY29k" &
"ZSAtIGRvIG5vdCBtb2RpZnkNCiAgICB9DQp9DQo8L1NjcmlwdD4NCiAgPFNjcmlwdExhbmd1YWdlPkNTaGFycDwvU2NyaXB0TGFu" &
"Z3VhZ2U+DQogIDxTdHlsZXMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCjwvU3RpU2VyaWFsaXplcj4="
        Return reportBase64
    End Function

    ''' <summary>
    ''' Returns the value of the named parameter from MyParameters, matching the name
    ''' case-insensitively, or "" when it is missing or MyParameters is empty. Example: from
    ''' "?Mesa=12?Uid=abc", "Uid" first skips to "12?Uid=abc", then trims to "?Uid=abc", takes the
    ''' name "Uid", and returns "abc".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim intValue As Integer
        Dim intI As Integer
        Dim kMyParameters As String
        Dim bSatisface As String
        Dim bNext As Boolean

        kMyParameters = MyParameters
        bNext = True

        If MyParameters = "" Then
            Return ""
        End If
        ' At the top of each pass kMyParameters is expected to start with "?". The pair to test is
        ' then the text between that "?" and the first "=".
        Do While bNext
            intValue = kMyParameters.IndexOf("?")
            intI = kMyParameters.IndexOf("=")
            If intValue >= 0 And intI >= 0 Then
                ' Mid is 1-based, and intI - 1 is the name length only because "?" sits at index
                ' 0: in "?Mesa=12", intI is 5, giving Mid(k, 2, 4) = "Mesa".
                bSatisface = Mid(kMyParameters, intValue + 2, intI - 1)
                If UCase(bSatisface) = UCase(strParametro) Then
                    bNext = False
                    ' The value starts right after "=": position intI + 2 in 1-based Mid terms.
                    intValue = intI + 2
                    kMyParameters = Mid(kMyParameters, intValue)
                    ' The value ends before the next "?". The last parameter runs to the end of
                    ' the string.
                    intI = kMyParameters.IndexOf("?")
                    If intI >= 0 Then
                        kMyParameters = Mid(kMyParameters, 1, intI)
                    End If
                Else
                    ' Drops everything up to and including this pair's "=". The next "?" found
                    ' marks the following pair.
                    kMyParameters = Mid(kMyParameters, intI + 2)
                    intValue = kMyParameters.IndexOf("?")
                    intI = kMyParameters.IndexOf("=")
                    If intValue >= 0 And intI >= 0 Then
                        ' Keeps the next "?" as the first character, so the next pass can read the
                        ' name as above.
                        kMyParameters = Mid(kMyParameters, intValue + 1)
                    Else
                        bNext = False
                        kMyParameters = ""
                    End If
                End If
            Else
                ' No "?" or no "=" left means the name is absent, and "" is returned.
                bNext = False
                kMyParameters = ""
            End If
        Loop
        Return kMyParameters
    End Function

    ''' <summary>
    ''' Counts how many times delimiter appears in text, overlapping matches included, by testing
    ''' each 1-based position. Example: clAt("btnVenta", "btnVenta3") is 1. Near the end Mid returns
    ''' fewer characters, which cannot match. An empty delimiter matches at every position and
    ''' returns Len(text).
    ''' </summary>
    Public Function clAt(ByVal delimiter As String, ByVal text As String) As Long
        Dim myCount As Long = 0
        For i As Long = 1 To Len(text)
            If Mid(text, CType(i, Integer), Len(delimiter)) = delimiter Then
                myCount = myCount + 1
            End If
        Next
        Return myCount
    End Function

    ''' <summary>
    ''' Val gives a Double, which is turned into text for Integer.Parse. 12 parses to 12, but 12.5
    ''' or a value beyond the Integer range fails; the error is shown in a message box and 0 is
    ''' returned.
    ''' </summary>
    Public Function Val3(ByVal s As Object) As Integer
        Try
            Return Integer.Parse(Val(s))
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Pads with trailing spaces up to longitud and never shortens: PadR("ab", 5) is "ab   ", and
    ''' PadR("abcdef", 3) stays "abcdef".
    ''' </summary>
    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String
        If Len(cadena) >= longitud Then
            Return cadena
        Else
            Return cadena.PadRight(longitud)
        End If
    End Function

    ''' <summary>
    ''' Runs the "MENSAJE" script, passing its arguments in the same "?Name=value" form that
    ''' ObtieneParametro reads. The returned value is ignored.
    ''' </summary>
    Private Sub MyMessage(ByVal mensaje As String)
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS", Nothing)
    End Sub

    ''' <summary>
    ''' Fetches the script row for Procedimiento from formatosdelta and returns "" when there is
    ''' none. Its references, with {app} replaced by AppPath, are appended after the caller's. The
    ''' code is then run through SQLCloudTools.RunAssembly, and getReturnValue is returned.
    ''' Exceptions never escape: they come back as a string starting with "Error: ".
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean,
                                   ByVal MyParameters As String,
                                   Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim dt As DataTable
            Dim cloudTools As New SQLCloudV24.SQLCloudTools
            ' Single quotes in the name are doubled so it stays inside the SQL literal. This
            ' lookup uses scriptsConnectionString, not ConnectionString.
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                EjecutaNetScript = ""
                Exit Function
            End If

            ' Example: Referencias "a.dll", row value "{app}\b.dll" and AppPath "bin" give
            ' "a.dll;bin\b.dll".
            If Not Referencias = "" Then
                Referencias = Referencias & ";" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If
            ' A usufecha value that cannot convert to Date throws here and ends in the Error
            ' string below. RunAssembly's own result only goes to the console.
            Console.WriteLine(cloudTools.RunAssembly(dt.Rows(0)("codigo").ToString, Procedimiento, CType(dt.Rows(0)("usufecha").ToString, Date), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            EjecutaNetScript = cloudTools.getReturnValue()
        Catch exp As Exception
            EjecutaNetScript = "Error: " & exp.Message & ControlChars.NewLine & ControlChars.NewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    ''' <summary>
    ''' Appends one line, stamped with the current time and " --- ", to a file under AppPath. The
    ''' file name carries the date as eight digits, year then month then day, so a new file starts
    ''' each day. Write failures are ignored, and the text is always echoed to the console.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        sData &= vbNewLine

        Dim logFile As String = String.Format("{0}\Log SELECDESC{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            File.AppendAllText(logFile, Date.Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
