' Prints or shows a sale's delivery-note report from parameters passed in as one "?Name=Value"
' string. Main reads the parameters through ObtieneParametro and loads the sale, its first line
' item and that item's serial numbers. It then fills the report's data sources, shows or prints
' the report, and can export it to PDF. On failure, EjecutaNetScript looks up a message script by
' name and runs it. ConnectionString, scriptsConnectionString, MyParameters and AppPath must be
' set before Main is called.
Imports SQLCloudV24

Public Class MainClass
    Public gf As New GlobalFunctions
    '
    Public ConnectionString As String
    ''' <summary>
    ''' Used only to find scripts in formatosdelta; ConnectionString serves every other query and is
    ''' also passed to the script run.
    ''' </summary>
    Public scriptsConnectionString As String
    Public MyParameters As String = ""
    ''' <summary>
    ''' Folder holding the "mrt" report folder; also where the PDF is written and what replaces
    ''' "{app}" in script references.
    ''' </summary>
    Public AppPath As String = ""
    '
    'Ejemplos:
    'MyParameters = "?Cliente=1?Articulo=A1" 'Esta informacion la proporciona el programa que llama al script
    '
    Public sEmpresa As String
    Public sUsuario As String
    Public sNombre As String
    Public sEstacion As String
    Public sPorPantalla As String
    Public sImpresora As String
    Public sIdDocumento As String
    Public sArticulo As String
    Public PorWhatsApp As String
    Public sTotalLetra As String
    ''' <summary>
    ''' Shows or prints the report only when the sale exists and the last report query returns
    ''' "Ok.".
    ''' </summary>
    Public Sub Main()
        Dim Reporte = New SQLCloudV24.ReportesCLOUD
        Dim sdata As String = ""
        Dim ds As DataTable
        Dim df As DataTable
        Dim dp As DataTable
        Dim resultado
        Dim X, K
        Dim Series As String
        Series = ""
        sEmpresa = ObtieneParametro("Empresa")
        sUsuario = ObtieneParametro("Usuario")
        sNombre = ObtieneParametro("Nombre")
        sEstacion = ObtieneParametro("Estacion")
        sPorPantalla = ObtieneParametro("PorPantalla")
        sImpresora = ObtieneParametro("Impresora")
        sIdDocumento = ObtieneParametro("IdDocumento")
        PorWhatsApp = ObtieneParametro("PorWhatsApp")
        sTotalLetra = ObtieneParametro("TotalLetra")
        '
        Reporte.LoadReport(AppPath & "\mrt\RemisionesV24.mrt")
        '
        ds = gf.SQLTable("SELECT * FROM ventas WHERE venta = " & Val(sIdDocumento), ConnectionString)
        If ds Is Nothing OrElse ds.Rows.Count = 0 Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error, no se puede mostrar el reporte?Imagen=4?Titulo=FenriBex POS")
            Exit Sub
        End If
        dp = gf.SQLTable("SELECT * FROM partvta WHERE venta = " & Val(sIdDocumento), ConnectionString)
        ' Only the first line item's article is used, both for serials here and for lots below;
        ' sArticulo stays empty if the sale has no lines.
        If dp.Rows.Count > 0 Then sArticulo = dp.Rows(0).Item("articulo").ToString
        df = gf.SQLTable("SELECT * FROM series WHERE articulo = '" & Replace(sArticulo, "'", "''") & "' AND entrada = 0 AND numerooperacion = " & Val(sIdDocumento), ConnectionString)
        K = 0
        Series = ""
        ' Joins serials with " - " but adds no separator after the last one, so S1, S2, S3 gives
        ' "S1 - S2 - S3", and no rows give "".
        While K < df.Rows.Count
            If K < (df.Rows.Count - 1) Then
                Series = Series & df.Rows(K).Item("serie").ToString.Trim & " - "
            Else
                Series = Series & df.Rows(K).Item("serie").ToString.Trim
            End If
            K = K + 1
        End While
        '
        Reporte.limpiaDatos()
        resultado = Reporte.ReportQuery("encabezado", "SELECT * FROM ventas INNER JOIN clients ON clients.cliente = ventas.cliente WHERE venta = " & ds.Rows(0).Item("venta").ToString.Trim, ConnectionString)
        resultado = Reporte.ReportQuery("clientes", "SELECT * FROM ventas INNER JOIN clients ON clients.cliente = ventas.cliente WHERE venta = " & ds.Rows(0).Item("venta").ToString.Trim, ConnectionString)
        resultado = Reporte.ReportQuery("partidas", "SELECT partvta.* FROM partvta INNER JOIN ventas ON ventas.venta = partvta.venta WHERE ventas.venta = " & ds.Rows(0).Item("venta").ToString.Trim, ConnectionString)
        resultado = Reporte.ReportQuery("lotes", "SELECT * FROM lotes WHERE articulo = '" & Replace(sArticulo, "'", "''") & "' AND entrada = 0 AND documento = 'REMISION'", ConnectionString)
        ' Each call overwrites resultado, so the check below sees only the value returned by this
        ' query.
        resultado = Reporte.ReportQuery("DatosEmpresa", "SELECT direccion1, telefonos, cp, web, email FROM econfig", ConnectionString)
        '
        Reporte.SincronizaDatos()
        '
        If resultado = "Ok." Then
            Reporte.AddVariable("Empresa", sEmpresa)
            Reporte.AddVariable("Usuario", sUsuario)
            Reporte.AddVariable("Series", Series)
            Reporte.AddVariable("TotalLetra", sTotalLetra)
            '
            If Val(sPorPantalla) Then
                Reporte.ShowReport()
            Else
                If sImpresora <> "" Then
                    Reporte.PrintReport(sImpresora, False)
                Else
                    Reporte.ShowReport()
                End If
            End If
            '
            If PorWhatsApp = "SI" Then
                '
                X = AppPath & "\" & "REMISION_" & sIdDocumento & ".pdf"
                ' Removes an earlier file with the same name first, so the export writes a fresh
                ' file for this sale id.
                If System.IO.File.Exists(X) Then
                    System.IO.File.Delete(X)
                End If
                '
                Reporte.ExportToPDF(AppPath & "\" & "REMISION_" & sIdDocumento & ".pdf")
            End If
        Else
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error, no se puede mostrar el reporte" & vbNewLine & vbNewLine & resultado & "?Imagen=4?Titulo=FenriBex POS")
        End If
    End Sub
    ''' <summary>
    ''' Returns a parameter's value, matched by name without regard to case, or "" when it is
    ''' absent. For "?Cliente=1?Articulo=A1" and "Articulo": "Cliente" fails, the string is cut to
    ''' "1?Articulo=A1" and then to "?Articulo=A1", the name matches, and the text after "=" up to
    ''' the next "?" gives "A1".
    ''' </summary>
    Public Function ObtieneParametro(strParametro As String) As String
        Dim Continua As Boolean = True
        Dim PosInterr As Integer
        Dim PosIguales As Integer
        Dim TmpParam As String
        '
        Dim strTmpPar As String = MyParameters
        '

        If MyParameters = "" Then
            Return ""
        End If
        '
        While Continua
            PosInterr = strTmpPar.IndexOf("?")
            PosIguales = strTmpPar.IndexOf("=")
            If (PosInterr >= 0 And PosIguales >= 0) Then
                ' Takes the characters between "?" and "="; the length PosIguales-1 fits because
                ' the loop keeps each remaining segment starting with "?" at index 0.
                TmpParam = Mid(strTmpPar, PosInterr + 2, PosIguales - 1)
                If UCase(TmpParam) = UCase(strParametro) Then
                    Continua = False
                    PosInterr = PosIguales + 2
                    strTmpPar = Mid(strTmpPar, PosInterr)
                    PosIguales = strTmpPar.IndexOf("?")
                    If PosIguales >= 0 Then
                        strTmpPar = Mid(strTmpPar, 1, PosIguales)
                    End If
                Else
                    'Obtener el siguiente dato
                    strTmpPar = Mid(strTmpPar, PosIguales + 2)
                    PosInterr = strTmpPar.IndexOf("?")
                    PosIguales = strTmpPar.IndexOf("=")
                    If (PosInterr >= 0 And PosIguales >= 0) Then
                        ' Mid is 1-based, so PosInterr+1 starts the next segment at its "?".
                        strTmpPar = Mid(strTmpPar, PosInterr + 1)
                    Else
                        Continua = False
                        strTmpPar = ""
                    End If
                End If
            Else
                Continua = False
                strTmpPar = ""
            End If
        End While
        '
        Return strTmpPar
    End Function
    ''' <summary>
    ''' Finds the script stored under Procedimiento, runs it through SQLCloudTools and returns the
    ''' script's return value. It returns "" when no script is stored and an error text when any
    ''' exception is thrown.
    ''' </summary>
    Public Function EjecutaNetScript(Procedimiento As String, ByVal Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional NetObject As Object = Nothing) As String
        Try
            Dim SQLCloud As New SQLCloudTools
            Dim Dt As DataTable
            '
            Dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If Dt Is Nothing OrElse Dt.Rows.Count = 0 Then
                Return ""
            End If
            '
            If Referencias <> "" Then
                ' Caller references come first, then the stored ones joined with ";", with "{app}"
                ' replaced by AppPath.
                Referencias = Referencias & ";" & Replace(Dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(Dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If
            '
            Console.WriteLine(SQLCloud.RunAssembly(Dt.Rows(0).Item("codigo").ToString, Procedimiento, Dt.Rows(0).Item("usufecha").ToString, Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, , , scriptsConnectionString))
            '
            Return SQLCloud.getReturnValue
            '
        Catch ex As Exception
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function
End Class
