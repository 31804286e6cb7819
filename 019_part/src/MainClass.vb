''' <summary>
''' Builds a sale ticket from options passed as one "?Name=Value" string in MyParameters, then opens
''' it in the designer, shows it or prints it. Main reads each option through ObtieneParametro and
''' loads the VentasPendientes.mrt layout under AppPath. It then registers the sale, its line items,
''' the user, the client and the header/footer text as named report data over ConnectionString.
''' MyParameters, ConnectionString and AppPath must be set before Main runs.
''' </summary>
Public Class MainClass

    Public gf As New SQLCloudV24.GlobalFunctions
    Public ConnectionString As String
    Public MyParameters As String = ""
    Public tools As New SQLCloudV24.SQLCloudTools
    Public AppPath As String = ""
    Public sEmpresa As String
    Public sPorPantalla As String
    Public sImpresora As String
    Public sVenta As String
    Public sDesglosarImpuesto As String
    Public sDiseniandoMe As String = ""
    Public ReturnValue As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""

    Public Sub Main()
        Dim r As Object = New SQLCloudV24.ReportesCLOUD
        Dim result As Object
        Dim draft As String = ""
        Dim midb As New SQLCloudV24.SQLServerTools
        Dim sSQL As String = ""
        Dim sSQL2 As String = ""

        Dim dtVentas As DataTable
        Dim dtTicketText As DataTable
        Dim sSQLTicketText As String = ""

        sSQL = ""
        sSQL2 = ""
        sSQLTicketText = ""


        ReturnValue = "Iniciando el proceso"

        midb.SetConnection(ConnectionString)


        sEmpresa = ObtieneParametro("Empresa")
        sPorPantalla = ObtieneParametro("PorPantalla")
        sImpresora = ObtieneParametro("Impresora")
        sVenta = ObtieneParametro("Venta")
        ' A missing or non-numeric sale number becomes 0, because it is concatenated unquoted into
        ' the ventas and partvta queries.
        If Not IsNumeric(sVenta) Then sVenta = "0"

        sDesglosarImpuesto = UCase(ObtieneParametro("DesglosarImpuesto"))
        sDiseniandoMe = UCase(ObtieneParametro("DiseniandoMe"))

        If sDesglosarImpuesto = "" Then sDesglosarImpuesto = "NO"
        ' With no DiseniandoMe option the report opens in the designer against sale 0.
        If sDiseniandoMe = "" Then
            sDiseniandoMe = "SI"
            sVenta = 0
        End If

        r.LoadReport(AppPath & "\mrt\VentasPendientes.mrt")

        dtVentas = midb.SQLTable("SELECT * FROM ventas WHERE venta = " & sVenta, ConnectionString)
        dtTicketText = midb.SQLTable("SELECT * FROM tickettext", ConnectionString)

        ' Outside design mode, the first sale row supplies the user and client filters, with
        ' quotes doubled so the values stay inside the SQL literals. Design mode uses fixed SYS
        ' rows instead.
        If sDiseniandoMe <> "SI" Then
            sSQL2 = "SELECT usuario, nombre FROM usuarios WHERE usuario = '" & dtVentas.Rows(0).Item("usuario").ToString.Trim.Replace("'", "''") & "'"
            sSQL = "SELECT * FROM clients WHERE cliente = '" & dtVentas.Rows(0).Item("cliente").ToString.Trim.Replace("'", "''") & "'"
        Else
            sSQL2 = "SELECT 'SYS' AS 'usuario', 'SYS' AS 'nombre'"
            sSQL = "SELECT * FROM clients WHERE cliente = 'SYS'"
        End If

        r.limpiaDatos()

        result = r.ReportQuery("venta", "SELECT * FROM ventas WHERE venta = " & sVenta, ConnectionString)
        result = r.ReportQuery("partidas", "SELECT * FROM partvta WHERE venta = " & sVenta, ConnectionString)

        result = r.ReportQuery("usuario", sSQL2, ConnectionString)
        result = r.ReportQuery("cliente", sSQL, ConnectionString)

        ' Header and footer fall back separately: a blank TextHeader becomes the company name and
        ' a blank Textend becomes the thank-you line. With no tickettext row, both defaults are
        ' selected without a FROM clause.
        If dtTicketText.Rows.Count > 0 Then
            If dtTicketText.Rows(0).Item("TextHeader").ToString.Trim <> "" Then
                sSQLTicketText = "SELECT TextHeader, "
            Else
                sSQLTicketText = "SELECT '" & Replace(sEmpresa, "'", "''") & "' AS 'TextHeader', "
            End If

            If dtTicketText.Rows(0).Item("Textend").ToString.Trim <> "" Then
                sSQLTicketText = sSQLTicketText & "Textend "
            Else
                sSQLTicketText = sSQLTicketText & "'*** GRACIAS POR SU COMPRA ***' AS 'Textend' "
            End If

            sSQLTicketText = sSQLTicketText & "FROM tickettext"
        Else
            sSQLTicketText = "SELECT '" & Replace(sEmpresa, "'", "''") & "' AS 'TextHeader', '*** GRACIAS POR SU COMPRA ***' AS 'Textend'"
        End If

        result = r.ReportQuery("encabezadoypie", sSQLTicketText, ConnectionString)

        r.SincronizaDatos()
        ' result here holds the return of the header/footer query, the last one assigned. Any text
        ' other than "Ok." goes into the error message.
        If result = "Ok." Then
            r.AddVariable("Empresa", sEmpresa)
            r.AddVariable("DesglosarImpuesto", sDesglosarImpuesto)

            If sDiseniandoMe = "SI" Then
                r.DesignReport()
            Else
                ' Any nonzero PorPantalla shows the report on screen. Otherwise it prints to the
                ' named Impresora, or is shown when no printer is given.
                If Val(sPorPantalla) Then
                    ReturnValue = "Si pasa por aqui"
                    r.ShowReport()
                Else
                    If sImpresora <> "" Then
                        r.PrintReport(sImpresora, False)
                    Else
                        r.ShowReport()
                    End If
                End If
            End If
        Else
            ' The error is passed to MENSAJE in the same ?Name=Value format that ObtieneParametro
            ' parses.
            tools.RunFromDatabase("MENSAJE", ConnectionString, "?Mensaje=Error, no se puede mostrar el formato" & vbNewLine & vbNewLine & result & "?Imagen=4?Titulo=FenriBex POS", Uid, Estacion, AppPath, Nothing, "")
        End If
    End Sub

    ''' <summary>
    ''' Finds a value by case-insensitive name and returns "" when MyParameters is empty or the name
    ''' is absent. The name length is taken as the "=" index minus one, so each pair must begin at
    ''' index 0.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim continuar As Boolean
        Dim LenSTR As Integer
        Dim LenSTR2 As Integer
        Dim nombre As String
        Dim sArgumentos As String

        sArgumentos = MyParameters
        continuar = True
        If MyParameters = "" Then
            ObtieneParametro = ""
        Else

            Do While continuar
                LenSTR = sArgumentos.IndexOf("?")
                LenSTR2 = sArgumentos.IndexOf("=")

                If LenSTR >= 0 And LenSTR2 >= 0 Then
                    ' For "?Empresa=ABC?Venta=12", "=" is at index 8, and Mid from 2 for 7
                    ' characters gives "Empresa".
                    nombre = Mid(sArgumentos, LenSTR + 2, LenSTR2 - 1)
                    If UCase(nombre) = UCase(strParametro) Then
                        continuar = False
                        ' On a match, the value runs from just after "=" up to the next "?":
                        ' Empresa gives "ABC" and Venta gives "12".
                        LenSTR = LenSTR2 + 2
                        sArgumentos = Mid(sArgumentos, LenSTR)
                        LenSTR2 = sArgumentos.IndexOf("?")
                        If LenSTR2 >= 0 Then sArgumentos = Mid(sArgumentos, 1, LenSTR2)
                    Else
                        ' On a miss, the string is cut after "=" to "ABC?Venta=12" and then moved
                        ' to its next "?", giving "?Venta=12".
                        sArgumentos = Mid(sArgumentos, LenSTR2 + 2)

                        LenSTR = sArgumentos.IndexOf("?")
                        LenSTR2 = sArgumentos.IndexOf("=")

                        If LenSTR >= 0 And LenSTR2 >= 0 Then
                            sArgumentos = Mid(sArgumentos, LenSTR + 1)
                        Else
                            continuar = False
                            sArgumentos = ""
                        End If
                    End If
                Else
                    continuar = False
                    sArgumentos = ""
                End If
            Loop
            ObtieneParametro = sArgumentos
        End If
    End Function

End Class
