' Produces a report from the conspoliza rows: Main reads named values out of the MyParameters
' string through ObtieneParametro, fills the Polizas.mrt layout with a query over
' ConnectionString, passes those values as report variables and shows the report. When the query
' result is not "Ok.", Main calls EjecutaNetScript instead, which fetches a stored script by name
' from formatosdelta over scriptsConnectionString and runs it through SQLCloudTools. The
' connection strings, MyParameters and AppPath are fields that Main and both helpers read, so they
' need to be set before Main is called.
Imports SQLCloudV24

Public Class MainClass
    Public gf As New GlobalFunctions
    Public ConnectionString As String
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Holds "?Name=Value" pairs, for example "?Empresa=ACME?Usuario=ana", in the form that
    ''' ObtieneParametro parses.
    ''' </summary>
    Public MyParameters As String = ""
    ''' <summary>
    ''' Base folder for the mrt layout path and the replacement for the "{app}" token in script
    ''' references.
    ''' </summary>
    Public AppPath As String = ""

    Public sEmpresa As String
    Public sUsuario As String
    Public sNombre As String
    Public sEstacion As String
    Public sPeriodo As String
    Public sRFC As String
    Public sDireccion1 As String
    Public sDireccion2 As String
    Public sCP As String
    Public sReporteConSaldo As String

    Public Sub Main()
        Dim Resultado
        Dim myReport As Object = New ReportesCLOUD
        Dim sSQL As String

        sSQL = "SELECT codagrup, NumCta, Descripcion, debe, haber FROM" & vbCrLf
        sSQL = sSQL & "conspoliza ORDER BY tipo, numpol, Orden"

        sReporteConSaldo = ObtieneParametro("ReporteConSaldo")
        sEmpresa = ObtieneParametro("Empresa")
        sUsuario = ObtieneParametro("Usuario")
        sNombre = ObtieneParametro("Nombre")
        sEstacion = ObtieneParametro("Estacion")
        sPeriodo = ObtieneParametro("Periodo")
        sRFC = ObtieneParametro("RFC")
        sDireccion1 = ObtieneParametro("Direccion1")
        sDireccion2 = ObtieneParametro("Direccion2")
        sCP = ObtieneParametro("CP")

        myReport.LoadReport(AppPath & "\mrt\Polizas.mrt")
        myReport.limpiaDatos()

        Resultado = myReport.ReportQuery("Polizas", sSQL, ConnectionString)
        myReport.SincronizaDatos()

        ' Only the exact text "Ok." counts as success; any other result is treated as an error
        ' message and shown to the user.
        If Resultado = "Ok." Then
            myReport.AddVariable("Empresa", sEmpresa)
            myReport.AddVariable("Usuario", sUsuario)
            myReport.AddVariable("Fecha", Date.Now)
            myReport.AddVariable("Periodo", sPeriodo)
            myReport.AddVariable("Nombre", sNombre)
            myReport.AddVariable("RFC", sRFC)
            myReport.AddVariable("Direccion1", sDireccion1)
            myReport.AddVariable("Direccion2", sDireccion2)
            myReport.AddVariable("CP", sCP)

            myReport.ShowReport()
        Else
            ' The message uses the same "?Key=Value" form that ObtieneParametro reads, with the
            ' query result text placed after two line breaks.
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error, no se puede mostrar el reporte" & vbCrLf & vbCrLf & Resultado & "?Imagen=4?Titulo=Contabilidad", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns the named value, matched case-insensitively, or "" when the name is absent or
    ''' MyParameters is empty. Each pass expects the remaining text to start with "?", which is why
    ''' IndiceIgual - 1 equals the name length.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim ContinuarCiclo As Boolean
        Dim IndiceX, IndiceIgual As Integer

        Dim Parametro As String
        Dim rParameters As String

        rParameters = MyParameters

        ContinuarCiclo = True

        If MyParameters = "" Then Return ""

        While ContinuarCiclo
            IndiceX = rParameters.IndexOf("?")
            IndiceIgual = rParameters.IndexOf("=")

            If IndiceX >= 0 And IndiceIgual >= 0 Then 'Si se encontraron
                ' With "?Empresa=ACME?Usuario=ana", IndiceX is 0 and IndiceIgual is 8, so Mid(r,
                ' 2, 7) yields "Empresa".
                Parametro = Mid(rParameters, IndiceX + 2, IndiceIgual - 1)

                If UCase(Parametro) = UCase(strParametro) Then
                    ContinuarCiclo = False
                    IndiceX = IndiceIgual + 2

                    ' For "?Usuario=ana", IndiceX becomes 10 and Mid(r, 10) leaves "ana"; if
                    ' another "?" follows, the next pair is cut off.
                    rParameters = Mid(rParameters, IndiceX)
                    IndiceIgual = rParameters.IndexOf("?")

                    If IndiceIgual >= 0 Then
                        rParameters = Mid(rParameters, 1, IndiceIgual)
                    End If
                Else
                    ' Skips past the "=" of the unmatched name, leaving "ACME?Usuario=ana". Mid(r,
                    ' IndiceX + 1) then drops the value, so the text starts at "?" again.
                    rParameters = Mid(rParameters, IndiceIgual + 2)

                    IndiceX = rParameters.IndexOf("?")
                    IndiceIgual = rParameters.IndexOf("=")

                    If IndiceX >= 0 And IndiceIgual >= 0 Then
                        rParameters = Mid(rParameters, IndiceX + 1)
                    Else
                        ' No further pair remains, so the search ends with an empty result.
                        ContinuarCiclo = False
                        rParameters = ""
                    End If
                End If
            Else
                ContinuarCiclo = False
                rParameters = ""
            End If
        End While

        Return rParameters
    End Function

    ''' <summary>
    ''' Runs a stored script by name and returns its return value. Returns "" when no row matches,
    ''' or an error text if any step throws. The MyParameters argument hides the field of the same
    ''' name.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Dim RSScript As System.Data.DataTable

        Try
            Dim xNetScript As New SQLCloudV24.SQLCloudTools

            'Obtenemos el codigo
            RSScript = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            If RSScript Is Nothing OrElse RSScript.Rows.Count = 0 Then
                Return ""
            Else
                ' The caller's references come first, joined with ";" to the stored ones, in which
                ' "{app}" is replaced by AppPath.
                If Referencias <> "" Then
                    Referencias = Referencias & ";" & Replace(RSScript.Rows(0).Item("referencias").ToString, "{app}", AppPath)
                Else
                    Referencias = "" & Replace(RSScript.Rows(0).Item("referencias").ToString, "{app}", AppPath)
                End If

                ' usufecha must convert with CDate; if it does not, the exception is caught and
                ' turned into the error text. The run's output goes to the console.
                Console.WriteLine(xNetScript.RunAssembly(RSScript.Rows(0).Item("codigo").ToString, Procedimiento, CDate(RSScript.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

                EjecutaNetScript = xNetScript.getReturnValue()
            End If
        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function

End Class
