' A modal dialog adds a new menu classification to the r_clasificacion table. Accept rejects an
' empty name, then checks for an existing row with the same name, and inserts only if none is
' found. It closes the dialog only after a successful insert. User messages go through
' EjecutaNetScript, which loads script code from formatosdelta using scriptsConnectionString and
' runs it through SQLCloudTools. Insert errors are also appended to a daily log file under
' AppPath.
Imports System.Data
Imports SQLCloudV24
Imports System.IO

Public Class MainClass

    ''' <summary>
    ''' scriptsConnectionString is read only when loading scripts, while ConnectionString serves the
    ''' classification queries and is also handed to each script run.
    ''' </summary>
    Public scriptsConnectionString As String
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public MyParameters As String = ""

    Public dtPlatillo As DataTable
    Public dtComponentes As DataTable

    ''' <summary>
    ''' The caller must set the connection strings and AppPath before calling Main, because Load and
    ''' every later step read them.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub
    Private Sub Form7_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        sql.SetConnection(ConnectionString)
        Desing()
    End Sub
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        salvaClasificacion()
    End Sub

    Sub salvaClasificacion()
        Dim dt As DataTable
        Dim resp As String = ""

        ' Only an exactly empty box is rejected; text made only of spaces passes on to the lookup.
        If txtClasificacion.Text = "" Then
            MyMessage("Es necesario indique la clasificación del menú")
            txtClasificacion.Focus()
        Else
            ' Single quotes are doubled so the name stays inside the SQL literal, e.g. O'Neil
            ' becomes 'O''Neil'. Any returned row counts as a duplicate.
            dt = sql.SQLTable("SELECT * FROM r_clasificacion WHERE clasificacion = '" & Replace(txtClasificacion.Text, "'", "''") & "'", ConnectionString)
            If dt.Rows.Count <> 0 Then
                MyMessage("Ya existe la clasificación indicada --> " & txtClasificacion.Text)
                txtClasificacion.Focus()
            Else
                sql.Reset()
                sql.CreateInsert("r_clasificacion")
                sql.AddField("clasificacion", txtClasificacion.Text)
                ' The same text is stored as both the classification and its description.
                sql.AddField("descripcion", txtClasificacion.Text)
                sql.AddField("incluirencarta", chkIncluirenCarta.Checked)
                resp = sql.Exec()
                ' Exec reports success only with the exact text "Ok."; any other return is logged
                ' as the error, and the user is told.
                If resp <> "Ok." Then
                    logErrorFile("Error al insertar " & resp)
                    MyMessage("Error al guardar la clasificación --> " & resp)
                    Exit Sub
                End If
                ' The dialog closes only when the insert succeeded.
                Me.Close()
            End If
        End If

    End Sub
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub
    Private Sub Desing()

        btnAceptar.BackColor = Color.FromArgb(22, 160, 134)
        btnCancelar.BackColor = Color.FromArgb(205, 97, 85)

        btnAceptar.ForeColor = Color.FromArgb(236, 240, 241)
        btnCancelar.ForeColor = Color.FromArgb(236, 240, 241)

    End Sub
    Private Function cNull(ByVal dato As String) As String
        Try
            Return dato.Trim
        Catch
            Return ""
        End Try
    End Function
    Private Sub MyMessage(ByVal mensaje As String)
        ' Parameters are packed as ?Name=value pairs, and the script's return value is ignored.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    Public Function EjecutaNetScript(Procedimiento As String, Referencias As String, Uid As String, Estacion As String, ByVal CompileOnMemory As Boolean, MyParameters As String, Optional NetObject As Object = Nothing) As String
        Try
            Dim mycloud As New SQLCloudTools
            Dim dt As DataTable
            ' If no script matches the procedure name, the result is "" and nothing runs.
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return ""
            End If
            ' {app} in the stored references becomes AppPath, and the result is joined after the
            ' caller's references with ";". For example, "a.dll" plus "{app}\b.dll" with AppPath
            ' C:\P gives "a.dll;C:\P\b.dll".
            If Referencias <> "" Then Referencias &= ";" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath) Else Referencias = "" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            ' The RunAssembly output only goes to the console; the caller receives getReturnValue.
            ' Any exception, including a failed CDate, comes back as an "Error:" string rather
            ' than being thrown.
            Console.WriteLine(mycloud.RunAssembly(dt.Rows(0).Item("codigo").ToString, Procedimiento, CDate(dt.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return mycloud.getReturnValue
        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    Sub logErrorFile(ByVal sData As String)
        sData &= vbCrLf
        ' The date formatted as yyyyMMdd is part of the file name, so each day gets its own log
        ' file.
        Dim path = String.Format("{0}\Log R_CLASIFICACION{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' A failed write is ignored, and the text is still echoed to the console.
            File.AppendAllText(path, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub
End Class
