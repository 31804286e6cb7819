Imports SQLCloudV24

Public Class MainClass
    'Imprime o muestra la salida de almacén de un traspaso entre sucursales
    Public ConnectionString As String
    Public scriptsConnectionString As String
    Public MyParameters As String = ""
    Public AppPath As String = ""

    ''' <summary>
    ''' MyParameters as 147 sends them: ?Empresa ?Usuario ?Nombre ?Estacion ?PorPantalla ?Impresora
    ''' ?IdDocumento (the salida). Shown on screen when PorPantalla is not 0 or no printer is named,
    ''' otherwise printed on that printer, as ORDEN NTS and TICKET NTS do.
    ''' </summary>
    Public Sub Main()
        Dim MyReport As Object = New ReportesCLOUD
        Dim oVariable As Object
        ' IdDocumento goes into the queries as a number only.
        Dim sSalida As String = Val(ObtieneParametro("IdDocumento")).ToString(Globalization.CultureInfo.InvariantCulture)

        MyReport.LoadReport(AppPath & "\mrt\Salidas.mrt")
        MyReport.limpiaDatos()
        oVariable = MyReport.ReportQuery("encabezado", "SELECT * FROM salidas WHERE salida = " & sSalida, ConnectionString)
        If oVariable = "Ok." Then oVariable = MyReport.ReportQuery("partidas", "SELECT salpart.partida, salpart.articulo, prods.descrip, salpart.cantidad, salpart.prDescrip, salpart.precio, salpart.cantidad * salpart.precio AS importe FROM salpart LEFT JOIN prods ON prods.articulo = salpart.articulo WHERE salpart.salida = " & sSalida & " ORDER BY salpart.partida", ConnectionString)
        If oVariable = "Ok." Then oVariable = MyReport.ReportQuery("sucursal", "SELECT sucursal, descrip FROM sucursal WHERE sucursal = (SELECT sucursal FROM salidas WHERE salida = " & sSalida & ")", ConnectionString)
        MyReport.SincronizaDatos()

        If oVariable = "Ok." Then
            MyReport.AddVariable("Empresa", ObtieneParametro("Empresa"))
            MyReport.AddVariable("Usuario", ObtieneParametro("Usuario"))
            MyReport.AddVariable("Nombre", ObtieneParametro("Nombre"))
            MyReport.AddVariable("Estacion", ObtieneParametro("Estacion"))
            If Val(ObtieneParametro("PorPantalla")) <> 0 Or ObtieneParametro("Impresora") = "" Then
                MyReport.ShowReport()
            Else
                MyReport.PrintReport(ObtieneParametro("Impresora"), False)
            End If
        Else
            Call New SQLCloudTools().RunFromDatabase("MENSAJE", ConnectionString, "?Mensaje=Error, no se puede mostrar el reporte" & vbNewLine & vbNewLine & oVariable & "?Imagen=4?Titulo=FenriBex POS", "", "", AppPath, Nothing, scriptsConnectionString)
        End If
    End Sub

    ''' <summary>The value of a "?Name=Value?Name2=Value2" parameter; "" when it is absent.</summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        For Each s As String In MyParameters.Split("?"c)
            If UCase(s).StartsWith(UCase(strParametro) & "=") Then Return Mid(s, Len(strParametro) + 2)
        Next
        Return ""
    End Function

End Class
