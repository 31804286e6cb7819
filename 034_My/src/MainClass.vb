' Copies every row of the prods table into the mensajesparalanube stage table as an sku message
' keyed by the row's articulo, printing one line per row. Main wraps the work so any exception is
' printed rather than propagated.
Imports SQLCloudV24

Public Class MainClass

  Public ConnectionString As String = ""
  Public AppPath As String = ""

  Public sql As New SQLServerTools

  Public Sub Main()

    Try
      insertaProductos()

    Catch ex As Exception
      Console.WriteLine(ex.ToString)
    End Try

  End Sub

  Public Sub insertaProductos()

    Dim dt As DataTable
    sql.SetConnection(ConnectionString)

    Dim resultado As String
    Dim n As Integer

    Dim sSQL As String = "SELECT * FROM prods"

    dt = sql.SQLTable(sSQL)

    n = 0
    For Each row As DataRow In dt.Rows

      'insert to stage table: mensajesparalanube
      sql.Reset()
      sql.CreateInsert("mensajesparalanube")
      sql.AddField("mensaje", "sku")
      sql.AddField("tipo", "sku")
      sql.AddField("emisor", "")
      sql.AddField("guid", row("articulo"))

      resultado = sql.Exec()
      ' n counts attempted inserts, so it advances even when an insert fails.
      n += 1
      ' Only the exact text "Ok." counts as success; any other result is printed as the error.
      If resultado <> "Ok." Then
        Console.WriteLine("Error al inertar en tabla [mensajesparalanube]: " & resultado)
      Else
        Console.WriteLine("Insertado: " & n & " --> " & row("articulo") & " " & row("descrip"))
      End If

    Next

    Console.WriteLine("Proceso terminado...")

  End Sub


End Class
