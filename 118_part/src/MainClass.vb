' Builds and outputs an order report. Main reads named values from the MyParameters string through
' ObtieneParametro, loads a report layout from under AppPath, and fills its datasets with order,
' line, client and company queries against ConnectionString, then shows or prints it. Failures are
' reported by running the stored script MENSAJE through EjecutaNetScript, which fetches code from
' the formatosdelta table over scriptsConnectionString and runs it with SQLCloudTools. Main and
' EjecutaNetScript read the public fields, so AppPath, both connection strings and MyParameters
' need values before Main is called.
Imports SQLCloudV24

Public Class MainClass
    ' Propiedades predeterminadas para todos los scripts
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Shared by Main and EjecutaNetScript for plain table queries.
    ''' </summary>
    Public gf As New GlobalFunctions

    Public ConnectionString As String
    ''' <summary>
    ''' Parameter text in the form ?Name=Value?Name=Value, as parsed by ObtieneParametro.
    ''' </summary>
    Public MyParameters As String

    ' Variables adicionales de acuerdo a las necesidades de cada script
    Public AppPath As String
    Public sEmpresa As String
    Public sUsuario As String
    Public sNombre As String
    Public sEstacion As String
    Public sPorPantalla As String
    Public sImpresora As String
    Public sIdDocumento As String
    Public sTotalLetra As String


    ' Estructura medular para ejecutar los scripts
    Sub Main()
        Dim dtPedido As DataTable
        Dim sMensaje As Object
        Dim Rpt As Object = New SQLCloudV24.ReportesCLOUD

        sEmpresa = ObtieneParametro("Empresa")
        sUsuario = ObtieneParametro("Usuario")
        sNombre = ObtieneParametro("Nombre")
        sEstacion = ObtieneParametro("Estacion")
        sPorPantalla = ObtieneParametro("PorPantalla")
        sImpresora = ObtieneParametro("Impresora")
        sIdDocumento = ObtieneParametro("IdDocumento")
        sTotalLetra = ObtieneParametro("TotalLetra")

        Rpt.LoadReport(AppPath & "\mrt\PedidosV24.mrt")
        ' Val turns a non-numeric id into 0, so only a number reaches the SQL; this query confirms
        ' the order exists before any report dataset is filled.
        dtPedido = gf.SQLTable("SELECT * FROM pedidos WHERE pedido = " & Val(sIdDocumento), ConnectionString)
        If dtPedido Is Nothing OrElse dtPedido.Rows.Count = 0 Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error, no se puede mostrar el reporte?Imagen=4?Titulo=FenriBex POS")
            Exit Sub
        End If

        Rpt.limpiaDatos()

        sMensaje = Rpt.ReportQuery("encabezado", "SELECT * FROM pedidos WHERE pedido = " & dtPedido.Rows(0).Item("pedido").ToString.Trim, ConnectionString)
        sMensaje = Rpt.ReportQuery("partidas", "SELECT p.*, pr.unidad FROM pedpar p INNER JOIN prods pr ON pr.articulo = p.articulo WHERE p.pedido = " & dtPedido.Rows(0).Item("pedido").ToString.Trim, ConnectionString)
        sMensaje = Rpt.ReportQuery("cliente", "SELECT * FROM clients WHERE cliente = '" & Replace(dtPedido.Rows(0).Item("cliente").ToString.Trim, "'", "''") & "'", ConnectionString)
        sMensaje = Rpt.ReportQuery("DatosEmpresa", "SELECT direccion1, telefonos, cp, web, email FROM econfig", ConnectionString)

        Rpt.SincronizaDatos()

        ' At this point sMensaje holds only the result of the last ReportQuery call, the
        ' DatosEmpresa one.
        If sMensaje = "Ok." Then
            Rpt.AddVariable("Empresa", sEmpresa)
            Rpt.AddVariable("Usuario", sUsuario)
            Rpt.AddVariable("TotalLetra", sTotalLetra)

            ' Any nonzero PorPantalla value shows the report on screen; otherwise it goes to the
            ' named printer, falling back to the screen when no printer was passed.
            If Val(sPorPantalla) Then
                Rpt.ShowReport()
            Else
                If sImpresora <> "" Then
                    Rpt.PrintReport(sImpresora, False)
                Else
                    Rpt.ShowReport()
                End If
            End If
        Else
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error, no se puede mostrar el reporte" & vbCrLf & vbCrLf & sMensaje & "?Imagen=4?Titulo=FenriBex POS")
        End If
    End Sub

    ''' <summary>
    ''' Case-insensitive lookup of one name in MyParameters, returning the text after its = up to
    ''' the next ?, or an empty string when the name is absent or MyParameters is empty. Example:
    ''' for ?Empresa=ACME?Usuario=ana and Usuario, the first pass reads Empresa, cuts to
    ''' ACME?Usuario=ana and then to ?Usuario=ana, and the second pass returns ana.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim blnOK As Boolean = True
        Dim intI, intC As Integer
        Dim strS As String

        ObtieneParametro = MyParameters
        If MyParameters = "" Then
            ObtieneParametro = ""
            Exit Function
        End If

        While blnOK
            intC = ObtieneParametro.IndexOf("?")
            intI = ObtieneParametro.IndexOf("=")
            If intC >= 0 And intI >= 0 Then
                ' Mid is 1-based, so with ? at index 0 this takes the intI-1 characters after it,
                ' which is the name.
                strS = Mid(ObtieneParametro, intC + 2, intI - 1)
                If UCase(strS) = UCase(strParametro) Then
                    blnOK = False
                    intC = intI + 2
                    ObtieneParametro = Mid(ObtieneParametro, intC)
                    intI = ObtieneParametro.IndexOf("?")
                    If intI >= 0 Then
                        ObtieneParametro = Mid(ObtieneParametro, 1, intI)
                    End If
                Else
                    ' Drops the non-matching name and its =, then cuts to the next ? so the
                    ' following pass again starts at a ?.
                    ObtieneParametro = Mid(ObtieneParametro, intI + 2)
                    intC = ObtieneParametro.IndexOf("?")
                    intI = ObtieneParametro.IndexOf("=")
                    If intC >= 0 And intI >= 0 Then
                        ObtieneParametro = Mid(ObtieneParametro, intC + 1)
                    Else
                        blnOK = False
                        ObtieneParametro = ""
                    End If
                End If
            Else
                blnOK = False
                ObtieneParametro = ""
            End If
        End While
    End Function

    ''' <summary>
    ''' Runs a script stored in formatosdelta under the Procedimiento name. Returns an empty string
    ''' when no row exists, the script's return value after it runs, or an error text when anything
    ''' throws.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, _
                                     ByVal Referencias As String, _
                                     ByVal Uid As String, _
                                     ByVal Estacion As String, _
                                     ByVal CompileOnMemory As Boolean, _
                                     ByVal MyParameters As String, _
                                     Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim dt As DataTable
            Dim sct As New SQLCloudTools

            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return ""
            Else
                If Referencias <> "" Then
                    ' {app} in the stored references becomes AppPath, appended after any caller
                    ' references with a ; separator.
                    Referencias = Referencias & ";" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
                Else
                    Referencias = "" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
                End If
                ' The RunAssembly result is only written to the console; the caller's value comes
                ' from getReturnValue afterwards.
                Console.WriteLine(sct.RunAssembly(dt.Rows(0).Item("codigo").ToString, Procedimiento, CDate(dt.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
                Return sct.getReturnValue ' Obligatoriamente si requiero un valor de regreso
            End If
        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

End Class
