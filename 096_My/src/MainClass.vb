' Labels every product in the prods table with a rotation class, based on how many months its
' inventory movements span compared with the whole movement history. Main sets the connection and
' then runs calculaClasificacion, which reads the overall date range, rates each product and
' writes the label back with an UPDATE. A second pass rereads the products marked Obsoleto and
' relabels them using their earliest entry movement. TextoSql prepares each article code for the
' SQL text.
Imports SQLCloudV24
Imports System.Windows.Forms

Public Class MainClass

    ''' <summary>
    ''' This is passed to SetConnection and to every SQLTable call, so it must be assigned before
    ''' Main runs.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLCloudV24.SQLServerTools

    Sub Main()
        ' Any exception is only printed. Updates already executed before the failure stay written.
        Try
            sql.SetConnection(ConnectionString)
            calculaClasificacion()

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

    End Sub

    Sub calculaClasificacion()
        Dim tabla As Object = sql.SQLTable("SELECT * FROM prods ORDER BY descrip", ConnectionString)
        Dim TablaPeriodo As Object = sql.SQLTable("SELECT MAX( f_movim ) AS fechaFinal, MIN( f_movim ) AS fechaInicial FROM movsinv", ConnectionString)
        Dim TablaIndividual As Object

        ' MIN over an empty movsinv still returns one row holding NULL, which is how an empty
        ' history is detected.
        If IsDBNull(TablaPeriodo.Rows(0)("fechaInicial")) Then
            Console.WriteLine("No existen movimientos de inventario que procesar")
            Return
        Else
            Dim minimo As Date = TablaPeriodo.Rows(0)("fechaInicial")
            Dim maximo As Date = TablaPeriodo.Rows(0)("fechaFinal")
            ' DateDiff with "m" counts calendar month boundaries crossed, so Jan 31 to Feb 1 gives
            ' 1.
            Dim PeriodosTotales As Object = DateDiff("m", minimo, maximo)
            Console.WriteLine("Periodos: " + PeriodosTotales.ToString)

            If PeriodosTotales <= 3 Then
                Console.WriteLine("Se requieren mas de tres periodos para hacer el analisis")
                Return
            End If
            Dim mifechaInicial As Date
            Dim mifechaFinal As Date

            Dim Periodos As Integer
            For Each prod As DataRow In tabla.Rows
                ' Lets pending window messages be processed during the long per-product loop.
                System.Windows.Forms.Application.DoEvents()

                TablaIndividual = sql.SQLTable("SELECT MAX( f_movim ) AS fechaFinal, MIN( f_movim ) AS fechaInicial FROM movsinv WHERE articulo = '" & TextoSql(prod("articulo")) & "'", ConnectionString)

                If IsDBNull(TablaIndividual.Rows(0)("fechaInicial")) Then
                    sql.SQLExec("UPDATE prods SET clasificacion = 'Nuevo solo en catalogo' WHERE articulo = '" & TextoSql(prod("articulo")) & "'")
                    Continue For
                Else
                    mifechaInicial = TablaIndividual.Rows(0)("fechaInicial")
                    mifechaFinal = TablaIndividual.Rows(0)("fechaFinal")

                    Periodos = DateDiff("m", mifechaInicial, mifechaFinal)

                    ' Example: with PeriodosTotales 10, a product spanning 7 months gives 7*100/10
                    ' = 70, which is labelled Medio. Exactly one of the five ranges matches any
                    ' value.
                    If Periodos > 0 Then
                        Dim Porcentaje As Decimal = (Periodos * 100) / PeriodosTotales

                        If Porcentaje >= 80 Then sql.SQLExec("UPDATE prods SET clasificacion = 'Alto' WHERE articulo = '" & TextoSql(prod("articulo")) & "'")
                        If Porcentaje >= 60 And Porcentaje < 80 Then sql.SQLExec("UPDATE prods SET clasificacion = 'Medio' WHERE articulo = '" & TextoSql(prod("articulo")) & "'")
                        If Porcentaje >= 30 And Porcentaje < 60 Then sql.SQLExec("UPDATE prods SET clasificacion = 'Bajo' WHERE articulo = '" & TextoSql(prod("articulo")) & "'")
                        If Porcentaje >= 10 And Porcentaje < 30 Then sql.SQLExec("UPDATE prods SET clasificacion = 'Lento' WHERE articulo = '" & TextoSql(prod("articulo")) & "'")
                        If Porcentaje < 10 Then sql.SQLExec("UPDATE prods SET clasificacion = 'Obsoleto' WHERE articulo = '" & TextoSql(prod("articulo")) & "'")

                        Console.WriteLine("Periodos producto: " + Porcentaje.ToString)
                    Else
                        ' A product whose movements all fall in one calendar month gets 0 here.
                        sql.SQLExec("UPDATE prods SET clasificacion = 'Obsoleto' WHERE articulo = '" & TextoSql(prod("articulo")) & "'")
                    End If
                End If
            Next

            ' The products are reread so this pass sees the Obsoleto labels just written.
            tabla = sql.SQLTable("SELECT * FROM prods WHERE clasificacion = 'Obsoleto' ORDER BY descrip", ConnectionString)
            Dim TablaMovimientosArticulo As Object
            Dim meses As Integer

            For Each prod As DataRow In tabla.Rows
                ' Only entry movements ('E') are read, sorted by date, so row 0 is the earliest
                ' entry.
                TablaMovimientosArticulo = sql.SQLTable("SELECT f_movim AS fechaInicial FROM movsinv WHERE articulo = '" & TextoSql(prod("articulo")) & "' AND ent_sal = 'E' ORDER BY f_movim", ConnectionString)
                If TablaMovimientosArticulo.Rows.Count = 0 Then
                    sql.SQLExec("UPDATE prods SET clasificacion = 'Nuevo solo en catalogo' WHERE articulo = '" & TextoSql(prod("articulo")) & "'")
                    Continue For
                Else
                    If IsDBNull(TablaMovimientosArticulo.Rows(0)("fechaInicial")) Then
                        Continue For
                    Else
                        ' The window is the last movement month plus 3 months. Example: if maximo
                        ' is in June and the first entry is in June, meses is 3 and the product
                        ' becomes Nuevo; a May entry gives 4 and the label stays.
                        meses = DateDiff("m", TablaMovimientosArticulo.Rows(0)("fechaInicial"), DateAdd("m", 3, maximo))
                        If meses <= 3 Then
                            sql.SQLExec("UPDATE prods SET clasificacion = 'Nuevo' WHERE articulo = '" & TextoSql(prod("articulo")) & "'")
                        End If
                        Console.WriteLine("Producto: " & prod("articulo") & " " & meses.ToString)
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Nothing or DBNull yields an empty string. Single quotes are doubled so the value can sit
    ''' inside a quoted SQL literal.
    ''' </summary>
    Private Function TextoSql(valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function

End Class
