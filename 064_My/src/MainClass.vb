' Imports client records from a CSV file chosen in a dialog into a SQL Server database through the
' SQLServerTools wrapper. Main must run first: it builds the form, points the shared sql object at
' ConnectionString and shows the form modally. BtnAceptar_Click adds the extra client columns,
' reads the file line by line, skips the header and hands each line to insertaRegistroPorprocesar.
' That function upserts the row's type into tipos, upserts the client into clients and queues a
' message in mensajesparalanube. Each step returns "Ok." on success, and any other text ends the
' import and is written out through log.
Imports System.Windows.Forms
Imports SQLCloudV24
Imports SQLCloudV24.SQLServerTools
Imports SQLCloudV24.GlobalFunctions
Imports System.IO
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Math

Public Class MainClass

    ''' <summary>
    ''' One statement builder is shared by every method, so Reset is called before each new
    ''' statement is built with CreateInsert or CreateUpdate and AddField.
    ''' </summary>
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Must be assigned before Main, which passes it to sql.SetConnection.
    ''' </summary>
    Public ConnectionString As String
    Private Sub BtnFileSearch_Click(sender As Object, e As EventArgs) Handles btnFileSearch.Click
        OpenFileDialog1.Filter = "Coma separated values|*.CSV"
        Dim response As DialogResult = OpenFileDialog1.ShowDialog() ' Show the dialog.
        If response = Windows.Forms.DialogResult.OK Then ' Test result.

        End If
        txtFile.Text = OpenFileDialog1.FileName
    End Sub
    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Checks the path, extends the clients table, then imports the file row by row, logging each
    ''' row with its result.
    ''' </summary>
    Private Sub BtnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Try
            If (String.IsNullOrEmpty(txtFile.Text)) Then
                log("Es necesario indicar el archivo CSV a importar")
                Exit Sub
            End If
            If System.IO.File.Exists(txtFile.Text) = False Then
                log("No existe el archivo indicado")
                Exit Sub
            End If
            ' The ten extra client columns are requested on every click, before the file is read,
            ' and the result of each SQLExec call is not checked.
            sql.SQLExec("ALTER TABLE clients ADD tiendaAsignada NVARCHAR(50)")
            sql.SQLExec("ALTER TABLE clients ADD genero NVARCHAR(50)")
            sql.SQLExec("ALTER TABLE clients ADD vigenciaInicial SMALLDATETIME")
            sql.SQLExec("ALTER TABLE clients ADD fechaVencimiento SMALLDATETIME")
            sql.SQLExec("ALTER TABLE clients ADD limitedia SMALLMONEY")
            sql.SQLExec("ALTER TABLE clients ADD limitemensual SMALLMONEY")
            sql.SQLExec("ALTER TABLE clients ADD horario NVARCHAR(50)")
            sql.SQLExec("ALTER TABLE clients ADD diasServicio NVARCHAR(250)")
            sql.SQLExec("ALTER TABLE clients ADD estatus NVARCHAR(50)")
            sql.SQLExec("ALTER TABLE clients ADD folio NVARCHAR(50)")

            ' Disabled for the whole import because log calls Application.DoEvents, which lets the
            ' form keep handling clicks while rows are being written.
            btnAceptar.Enabled = False
            Dim oFileinfo As FileInfo
            oFileinfo = New FileInfo(txtFile.Text)
            Dim iRecord As Integer = 0
            Using reader As StreamReader = oFileinfo.OpenText()
                While Not reader.EndOfStream
                    Dim sFileLine As String = reader.ReadLine()
                    If iRecord >= 1 Then
                        Dim sResult = insertaRegistroPorprocesar(sFileLine)
                        log(iRecord & "->" & sFileLine & "-" & sResult)
                        ' The import stops at the first row that does not return "Ok.". Rows
                        ' already written stay in the database, and btnAceptar is enabled again.
                        If (sResult <> "Ok.") Then
                            btnAceptar.Enabled = True
                            Exit Sub
                        End If
                    End If
                    iRecord = iRecord + 1
                End While
            End Using
            MsgBox("Proceso terminado", MsgBoxStyle.Information, "Skus")
            log("Archivo procesado: " & txtFile.Text)
            txtFile.Text = ""
            btnAceptar.Enabled = True
        Catch ex As Exception
            log(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Maps one CSV line to the tipos, clients and mensajesparalanube tables and returns "Ok." or a
    ''' message prefixed with the table that failed.
    ''' </summary>
    Public Function insertaRegistroPorprocesar(ByVal sLine As String) As String
        Dim oFunctions As New GlobalFunctions
        ' The fields are split on commas outside quoted fields. Indexes 0 to 12 must all
        ' exist, or the IndexOutOfRange exception reaches the Catch in BtnAceptar_Click.
        Dim split() As String = SplitCsvLine(sLine)
        ' The lookup key is trimmed, uppercased and has quotes doubled, so a type of " o'x " is
        ' searched as 'O''X'.
        Dim DT2 As DataTable = sql.SQLTable("SELECT tipo FROM tipos WHERE tipo = '" & split(12).Trim.ToUpper.Replace("'", "''") & "'")
        sql.Reset()
        ' No matching row means an insert; otherwise the row with that key is updated, and the
        ' clients upsert below chooses the same way.
        If (DT2.Rows.Count = 0) Then
            sql.CreateInsert("tipos")
        Else
            sql.CreateUpdate("tipos", "tipo = '" & split(12).Trim.ToUpper.Replace("'", "''") & "'")
        End If
        sql.AddField("tipo", split(12).Trim.ToUpper)
        sql.AddField("descrip", split(12).Trim.ToUpper)
        Dim msg As String = sql.Exec()
        If msg <> "Ok." Then
            Return "Tipos->" & msg
        End If

        Dim DT As DataTable = sql.SQLTable("SELECT cliente FROM clients WHERE cliente = '" & split(1).Trim.ToUpper.Replace("'", "''") & "'")
        sql.Reset()
        If (DT.Rows.Count = 0) Then
            sql.CreateInsert("clients")
        Else
            sql.CreateUpdate("clients", "cliente = '" & split(1).Trim.ToUpper.Replace("'", "''") & "'")
        End If


        ' Column map from the CSV: 0 store, 1 client key, 2 name, 3 gender, 4 start date, 5 expiry
        ' date, 6 daily limit, 7 monthly limit, 8 schedule, 9 service days, 10 status, 11 price,
        ' 12 type.
        sql.AddField("cliente", split(1).Trim.ToUpper)
        sql.AddField("NOMBRE", split(2).Trim.ToUpper)
        sql.AddField("CALLE", "")
        sql.AddField("COLONIA", "")
        sql.AddField("POBLA", "")
        sql.AddField("ESTADO", "")
        sql.AddField("PAIS", "MEXICO")
        sql.AddField("TELEFONO", "")
        sql.AddField("DIAS", 0)
        sql.AddField("CREDITO", 0)
        sql.AddField("DESC1", 0)
        sql.AddField("DESC2", 0)
        sql.AddField("DESC3", 0)
        sql.AddField("DESC4", 0)
        sql.AddField("DESC5", 0)
        sql.AddField("RFC", "")
        ' Stores split(12) as read, without the Trim and ToUpper used for the tipos key.
        sql.AddField("TIPO", split(12))
        sql.AddField("CONTACTO", "")
        sql.AddField("COBRADOR", "SYS")
        sql.AddField("VEND", "SYS")
        ' Val2 converts the text, and CDbl turns the result into a Double.
        sql.AddField("PRECIO", CDbl(oFunctions.Val2(split(11))))
        sql.AddField("CP", "")
        sql.AddField("PROSPECT", 0)
        sql.AddField("REVISION", "")
        sql.AddField("OBSERV", "")
        sql.AddField("ZONA", "SYS")
        sql.AddField("CORREO", "")
        sql.AddField("URL", "")
        sql.AddField("USUARIO", "")
        sql.AddField("USUHORA", Now.ToString("HH:mm:ss"))
        sql.AddField("USUFECHA", Now)
        sql.AddField("PROVEEDOR", "")
        sql.AddField("CURB", "")
        sql.AddField("CORTE", 0)
        sql.AddField("COBRO", "")
        sql.AddField("CONCEPTO", "")
        ' INGRESO is set to Now on updates too, so it holds the time of the latest import of that
        ' client.
        sql.AddField("INGRESO", Now)
        sql.AddField("bloqueado", 0)
        sql.AddField("claveweb", "")
        sql.AddField("emailcobranza", "")
        sql.AddField("embarcar", "")
        sql.AddField("foto", "")
        sql.AddField("puntos", 0)
        sql.AddField("recomendado", "")
        sql.AddField("localidad", "")
        sql.AddField("numeroExterior", "")
        sql.AddField("numeroInterior", "")
        sql.AddField("TiendaAsignada", split(0))
        ' folio keeps the untrimmed text of field 1, while cliente holds it trimmed and
        ' uppercased.
        sql.AddField("folio", split(1))
        sql.AddField("genero", split(3))
        ' Both dates are passed as text, so converting them to SMALLDATETIME is left to the
        ' database.
        sql.AddField("vigenciaInicial", split(4))
        sql.AddField("fechaVencimiento", split(5))
        sql.AddField("limiteDia", CDbl(oFunctions.Val2(split(6))))
        sql.AddField("limiteMensual", CDbl(oFunctions.Val2(split(7))))
        sql.AddField("horario", split(8))
        sql.AddField("diasServicio", split(9))
        sql.AddField("estatus", split(10))
        sql.CreateQuery()
        Dim msg2 As String = sql.Exec()
        If msg2 <> "Ok." Then
            ' The generated SQL text is appended so the log shows the exact statement that failed.
            Return "Clientes->" & msg2 & vbNewLine & sql.SQL()
        End If
        ' Reads back the guid of the client just saved; Rows(0) needs the lookup to find that row.
        Dim DT3 As DataTable = sql.SQLTable("SELECT guid FROM clients WHERE cliente = '" & split(1).Trim.ToUpper.Replace("'", "''") & "'")
        sql.Reset()
        sql.CreateInsert("mensajesparalanube")
        sql.AddField("mensaje", "cliente")
        sql.AddField("tipo", "cliente")
        sql.AddField("emisor", "")
        sql.AddField("guid", DT3.Rows(0).Item("guid"))
        ' This message is the row's result, and "Ok." lets the import continue to the next line.
        Return sql.Exec()
    End Function
    ''' <summary>
    ''' Splits on commas outside quotes, so a,"b,c",d gives three fields: a, b,c and d.
    ''' </summary>
    Private Function SplitCsvLine(ByVal sLine As String) As String()
        Try
            Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(New StringReader(sLine))
                parser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                parser.TrimWhiteSpace = False
                Dim fields() As String = parser.ReadFields()
                ' A blank line yields one empty field, so indexing split(12) in the caller throws.
                If fields Is Nothing Then Return New String() {""}
                Return fields
            End Using
        Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
            ' A line the parser rejects, such as one with an unclosed quote, is split on every
            ' comma instead.
            Return sLine.Split(","c)
        End Try
    End Function
    Public Sub Main()
        InitializeComponent()
        sql.SetConnection(ConnectionString)
        Me.ShowDialog()
    End Sub
    Public Sub log(ByVal sData As String)
        ' Each entry is prefixed with a timestamp, then the caret is moved to the end so the
        ' newest line stays visible.
        rtbCode.AppendText(Now.ToString("yyyy-MM-dd HH:mm:ss") & "-->" & sData & vbNewLine)
        rtbCode.SelectionStart = rtbCode.Text.Length
        rtbCode.ScrollToCaret()
        ' Lets the form repaint during the long import loop so each logged row appears as it is
        ' processed.
        Application.DoEvents()
    End Sub
End Class
