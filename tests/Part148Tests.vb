''' <summary>148_part (ACTUALIZAFENRIBEX20): moves the stored scripts and forms of a database from version 20 to 24,
''' run through the engine on a scratch database (scratch148).</summary>
Public Class Part148Tests
    ''' <summary>
    ''' Same server as the main tests, but with the catalogue switched from pos to scratch148 by
    ''' replacing the Initial Catalog text, so the migration's rewrites do not touch pos.
    ''' </summary>
    Private Shared ReadOnly Otra As String = ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=scratch148")

    ''' <summary>
    ''' Runs the SQL on the scratch database and returns any result set; for DELETE or INSERT the
    ''' table comes back empty.
    ''' </summary>
    Private Shared Function Otro(sql As String) As DataTable
        Dim t As New DataTable
        Using da As New SqlDataAdapter(sql, Otra)
            da.Fill(t)
        End Using
        Return t
    End Function

    <Fact>
    Public Sub Scripts_and_forms_are_rewritten_for_V24_except_the_migration_itself()
        ' Also deletes the migration's own row, so the insert below does not add a second one.
        Otro("DELETE FROM formatosdelta WHERE formato LIKE 'P148%' OR formato = 'ACTUALIZAFENRIBEX20'; DELETE FROM formasdelta WHERE forma LIKE 'P148%'")
        ' The two lines spell it SQLCloudV20 and SQLCloudv20; both must come out as SQLCloudV24.
        Const v20 As String = "Imports SQLCloudV20" & vbLf & "Dim t As New SQLCloudv20.SQLServerTools"
        ' v20 is spliced into a SQL literal and contains no quote. Of the three references, two
        ' sit under the sqlcloud folder and one under sqlcloudv20, and all three must end up under
        ' SqlCloudV24.
        Otro("INSERT INTO formatosdelta (formato, codigo, referencias, descrip) VALUES ('P148A', '" & v20 & "', '{app}\sqlcloud\sqlcloudv20.dll;{app}\sqlcloudv20\cfdi.dll;{app}\sqlcloud\otra.dll', 'P148'), ('ACTUALIZAFENRIBEX20', '" & v20 & "', '', 'P148')")
        ' CHAR(10) joins two lines; the lowercase ambiente.connection.execute on the second line
        ' must become Ambiente.Execute.
        Otro("INSERT INTO formasdelta (forma, codigo, descrip) VALUES ('P148F', 'x = Ambiente.Connection.Execute(""SELECT * FROM prods"")' + CHAR(10) + 'ambiente.connection.execute(""DELETE FROM t"")', 'P148')")

        ' The migration is read from and applied to the scratch database; the main connection
        ' string goes in the last argument.
        Call New SQLCloudTools().RunFromDatabase("ACTUALIZAFENRIBEX20", Otra, "", "SUP", "CAJA1", AppPath, Nothing, ConnectionString)

        Dim a = Otro("SELECT codigo, referencias FROM formatosdelta WHERE formato = 'P148A'").Rows(0)
        Assert.Equal("Imports SQLCloudV24" & vbLf & "Dim t As New SQLCloudV24.SQLServerTools", a("codigo"))
        Assert.Equal("{app}\SqlCloudV24\sqlcloudv24.dll;{app}\SqlCloudV24\cfdi.dll;{app}\SqlCloudV24\otra.dll", a("referencias"))
        ' The migration's own row keeps its V20 code.
        Assert.Equal(v20, Otro("SELECT codigo FROM formatosdelta WHERE formato = 'ACTUALIZAFENRIBEX20'").Rows(0)(0))
        Assert.Equal("x = Ambiente.CreaRecordSet(""SELECT * FROM prods"")" & vbLf & "Ambiente.Execute(""DELETE FROM t"")", Otro("SELECT codigo FROM formasdelta WHERE forma = 'P148F'").Rows(0)(0))
    End Sub
End Class
