''' <summary>
''' Gives every row of a table its own new random GUID: it reads all the rows, then sends one UPDATE
''' per row, matched on that row's key column, and prints each result. Main must set the connection
''' first.
''' </summary>
Public Class MainClass
    Public ConnectionString As String = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public Sub Main()
        Try
            ' The later SQLExec calls take no connection string, so they rely on the connection
            ' set here.
            sql.SetConnection(ConnectionString)
            colocaGuids()
        Catch ex As Exception
            Console.WriteLine("Error general: " & ex.ToString)
        End Try

    End Sub

    Public Sub colocaGuids()
        ' Main runs only the ventas pass.
        colocaGuidVenta()
    End Sub

    Public Sub colocaGuidPartidasDeVenta()
        Dim tabla = sql.SQLTable("SELECT * FROM partvta", ConnectionString)
        For Each it As DataRow In tabla.Rows
            Console.WriteLine(sql.SQLExec(("UPDATE partvta SET puid = '" & Guid.NewGuid.ToString.Trim & "' WHERE id_salida = " & it("id_salida"))))
        Next
    End Sub

    Public Sub colocaGuidMovsinv()
        Dim n As Long
        Dim tabla = sql.SQLTable("SELECT * FROM movsinv", ConnectionString)
        For Each it As DataRow In tabla.Rows
            n += 1
            Console.WriteLine(n.ToString & " " & sql.SQLExec(("UPDATE movsinv SET guid = '" & Guid.NewGuid.ToString.Trim & "' WHERE consec = " & it("consec"))))
        Next
    End Sub

    Public Sub colocaGuidVenta()
        Dim n As Long
        Dim tabla = sql.SQLTable("SELECT * FROM ventas", ConnectionString)
        For Each it As DataRow In tabla.Rows
            ' The counter numbers each printed line, one per row.
            n += 1
            Console.WriteLine(n.ToString & " " & sql.SQLExec(("UPDATE ventas SET guid = '" & Guid.NewGuid.ToString.Trim & "' WHERE venta = " & it("venta"))))
        Next
    End Sub
End Class
