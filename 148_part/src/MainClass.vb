''' <summary>
''' Rewrites Visual Basic source and reference lists stored in two database tables so they point at
''' SQLCloudV24 and use Ambiente.Execute or Ambiente.CreaRecordSet. Main sets the connection, then
''' runs the formatos pass and then the formas pass. Each pass reads rows, applies plain text
''' replacements, and writes each row back through the shared sql object with Reset, CreateUpdate,
''' AddField and Exec.
''' </summary>
Public Class MainClass

    ''' <summary>
    ''' Must be assigned before Main, which hands it to SetConnection.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public sql_remote As New SQLCloudV24.SQLServerTools
    Public Sub Main()
        sql.SetConnection(ConnectionString)
        actualizaFormatos()
        actualizaFormas()
    End Sub

    Public Sub actualizaFormatos()
        Try
            Dim filas As DataTable = sql.SQLTable("SELECT * FROM formatosdelta WHERE formato <> 'ACTUALIZAFENRIBEX20'")
            For Each fila As DataRow In filas.Rows
                Dim codigo As String = fila("codigo")
                ' String.Replace is case-sensitive, so each spelling that should be rewritten
                ' needs its own call.
                codigo = codigo.Replace("SQLCloudV20.", "SQLCloudV24.")
                codigo = codigo.Replace("SQLCloudv20.", "SQLCloudV24.")
                codigo = codigo.Replace("Imports SQLCloudV20", "Imports SQLCloudV24")
                ' Concatenating with "" turns a DBNull value into an empty string before Replace
                ' runs.
                Dim referencias As String = "" & fila("referencias")
                referencias = referencias.Replace("{app}\sqlcloud\sqlcloudv20.dll", "{app}\SqlCloudV24\sqlcloudv24.dll")
                referencias = referencias.Replace("{app}\sqlcloudv20\sqlcloudv20.dll", "{app}\SqlCloudV24\sqlcloudv24.dll")
                referencias = referencias.Replace("{app}\sqlcloudv20\cfdi.dll", "{app}\SqlCloudV24\cfdi.dll")
                ' This must come after the more specific paths. If it ran first,
                ' "{app}\sqlcloud\sqlcloudv20.dll" would become
                ' "{app}\SqlCloudV24\sqlcloudv20.dll" and keep the old file name.
                referencias = referencias.Replace("{app}\sqlcloud\", "{app}\SqlCloudV24\")
                ' Clears the previous row's update before the next one is built.
                sql.Reset()
                ' Doubling single quotes lets the key sit inside a SQL string literal.
                sql.CreateUpdate("formatosdelta", "formato = '" & CStr("" & fila("formato")).Replace("'", "''") & "'")
                sql.AddField("codigo", codigo)
                sql.AddField("referencias", referencias)
                Dim resultado As String = sql.Exec()
                Console.WriteLine("Formato actualizado: " & fila("formato") & " " & fila("descrip") & " " & resultado)
            Next fila
        Catch ex As Exception
            ' An exception ends the remaining rows of this pass, but Main still runs
            ' actualizaFormas.
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Sub actualizaFormas()
        Try
            Dim filas As DataTable = sql.SQLTable("SELECT * FROM formasdelta WHERE codigo LIKE '%Ambiente.Connection.Execute%'")
            For Each fila As DataRow In filas.Rows
                Dim codigo As String = fila("codigo")
                codigo = codigo.Replace("Ambiente.Connection.Execute", "Ambiente.Execute")
                codigo = codigo.Replace("ambiente.connection.execute", "Ambiente.Execute")
                codigo = codigo.Replace("Ambiente.Connection.execute", "Ambiente.Execute")
                sql.Reset()
                sql.CreateUpdate("formasdelta", "forma = '" & CStr("" & fila("forma")).Replace("'", "''") & "'")
                sql.AddField("codigo", codigo)
                Dim resultado As String = sql.Exec()
                Console.WriteLine("Forma actualizada: " & fila("forma") & " " & fila("descrip") & " " & resultado)
            Next fila
            ' Runs after the first loop, so it also picks up rows that loop just rewrote. The
            ' doubled quote matches Ambiente.Execute("SELECT.
            filas = sql.SQLTable("SELECT * FROM formasdelta WHERE codigo LIKE '%Ambiente.Execute(""SELECT%'")
            For Each fila As DataRow In filas.Rows
                Dim codigo As String = fila("codigo")
                ' For example, Ambiente.Execute("SELECT * FROM x") becomes
                ' Ambiente.CreaRecordSet("SELECT * FROM x"). Execute calls that do not start with
                ' a literal SELECT stay unchanged.
                codigo = codigo.Replace("Ambiente.Execute(""SELECT", "Ambiente.CreaRecordSet(""SELECT")
                sql.Reset()
                sql.CreateUpdate("formasdelta", "forma = '" & CStr("" & fila("forma")).Replace("'", "''") & "'")
                sql.AddField("codigo", codigo)
                Dim resultado As String = sql.Exec()
                Console.WriteLine("Forma actualizada " & fila("forma") & " " & fila("descrip") & " " & resultado)
            Next fila
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

End Class
