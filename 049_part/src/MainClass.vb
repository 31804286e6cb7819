' Imports a comma-separated SKU price list into the listasporaplicar table of a SQL Server
' database through a dialog form. Main must run first: it passes ConnectionString to the shared
' sql helper and then shows the form. The user picks a file, and the accept button reads it line
' by line, skipping the header. Each row goes to insertaRegistroPorprocesar, and each result is
' written to the rich text box by log. The import stops at the first row whose result is not
' "Ok.".
Imports System.IO

Public Class MainClass
    ''' <summary>
    ''' Must be set by the caller before Main, which hands it to sql.SetConnection.
    ''' </summary>
    Public ConnectionString As String

    Public sql As New SQLCloudV24.SQLServerTools

    Public Sub Main()
        InitializeComponent()
        Me.sql.SetConnection(Me.ConnectionString)

        Me.ShowDialog()

    End Sub


    Private Sub BtnFileSearch_Click(sender As Object, e As EventArgs) Handles btnFileSearch.Click

        openFileDialog1.Filter = "Coma separated values|*.CSV"
        ' Only OK copies the chosen path, so a cancelled dialog leaves txtFile unchanged.
        If openFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtFile.Text = Me.OpenFileDialog1.FileName
        End If


    End Sub


    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()

    End Sub

    Private Sub BtnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Try
            If String.IsNullOrEmpty(Me.txtFile.Text) Then
                log("Es necesario indicar el archivo CSV a importar")

                Exit Sub
            End If


            If Not File.Exists(Me.txtFile.Text) Then
                log("No existe el archivo indicado")
                Exit Sub
            End If
            ' Disabled during the import so the DoEvents call in log cannot let a second click
            ' start another pass; each exit after this point enables it again.
            btnAceptar.Enabled = False

            Dim objFile As New FileInfo(Me.txtFile.Text)
            Dim nLine As Integer = 0

            Using sr As StreamReader = objFile.OpenText()
                Do While Not sr.EndOfStream
                    Dim strLine As String = sr.ReadLine()
                    If nLine >= 1 Then

                        Dim sResult As String = Me.insertaRegistroPorprocesar(strLine)

                        log(nLine & "->" & strLine & "-" & sResult)
                        ' Any result other than exactly "Ok." stops at that row. Rows inserted
                        ' before it stay in the table, and the path stays in txtFile.
                        If sResult <> "Ok." Then
                            btnAceptar.Enabled = True
                            Exit Sub
                        End If
                    End If
                    nLine += 1
                Loop

            End Using
            MsgBox("Proceso terminado", MsgBoxStyle.Information, "Skus")
            log("Archivo procesado: " + Me.txtFile.Text)

            ' Cleared only after every row succeeded.
            Me.txtFile.Text = ""
            btnAceptar.Enabled = True

        Catch ex As Exception
            log(ex.Message)
            btnAceptar.Enabled = True
        End Try


    End Sub

    Public Function insertaRegistroPorprocesar(sLine As String) As String


        Dim gf As New SQLCloudV24.GlobalFunctions
        ' These schema statements are sent before every row, and their results are not checked.
        sql.SQLExec("CREATE TABLE listasporaplicar (sku NVARCHAR(30), claveinterna NVARCHAR(30), descripcion NVARCHAR(250), unidad NVARCHAR(20), linea NVARCHAR(50), marca NVARCHAR(50), precioDeVenta SMALLMONEY, PrecioEspecial SMALLMONEY, costo SMALLMONEY, impuesto NVARCHAR(5), fechaAplicacion SMALLDATETIME, bloqueado NVARCHAR(1), zona1 SMALLMONEY, zona2 SMALLMONEY, zona3 SMALLMONEY, aplicado INT )")
        sql.SQLExec("ALTER TABLE listasporaplicar ADD ID INT IDENTITY(1,1)")
        sql.SQLExec("CREATE INDEX  listasporaplicar_x1 ON listasporaplicar (aplicado)")
        sql.SQLExec("CREATE UNIQUE INDEX  listasporaplicar_x2 ON listasporaplicar (id)")

        ' Plain split with no quote handling, so a comma inside a field shifts every later column.
        ' A line with fewer than 15 fields throws IndexOutOfRangeException, which BtnAceptar_Click
        ' catches and logs.
        Dim lineaAr() As String = sLine.Split(",")


        sql.Reset()

        sql.CreateInsert("listasporaplicar")
        sql.AddField("sku", lineaAr(0).Trim.ToUpper)
        sql.AddField("claveinterna", lineaAr(1).Trim.ToUpper)
        sql.AddField("descripcion", lineaAr(2).Trim.ToUpper)
        sql.AddField("unidad", lineaAr(3).Trim.ToUpper)
        sql.AddField("linea", lineaAr(4).Trim.ToUpper)
        sql.AddField("marca", lineaAr(5).Trim.ToUpper)
        ' Money columns go through gf.Val2. Text columns are trimmed and upper-cased, while
        ' impuesto, fechaAplicacion and bloqueado are passed through as they are. aplicado and ID
        ' are not set here.
        sql.AddField("preciodeventa", gf.Val2(lineaAr(6)))
        sql.AddField("precioEspecial", gf.Val2(lineaAr(7)))
        sql.AddField("costo", gf.Val2(lineaAr(8)))
        sql.AddField("impuesto", lineaAr(9))
        sql.AddField("fechaAplicacion", lineaAr(10))
        sql.AddField("bloqueado", lineaAr(11))
        sql.AddField("zona1", gf.Val2(lineaAr(12)))
        sql.AddField("zona2", gf.Val2(lineaAr(13)))
        sql.AddField("zona3", gf.Val2(lineaAr(14)))

        Return sql.Exec

    End Function

    Public Sub log(ByVal sData As String)
        ' Each entry gets a timestamp prefix, and the box scrolls to the end. DoEvents lets the
        ' form repaint during the row loop.
        Me.rtbCode.AppendText(Now.ToString("yyyy-MM-dd HH:mm:ss") & "-->" & sData & vbNewLine)
        rtbCode.SelectionStart = rtbCode.Text.Length
        rtbCode.ScrollToCaret()
        Application.DoEvents()
    End Sub

End Class
