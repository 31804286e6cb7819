' Shows the printers stored in the r_impresoras table in a modal grid and returns the one the user
' picks through ReturnValue. The caller sets ConnectionString, scriptsConnectionString, AppPath,
' Uid and Estacion before calling Main, because Load and every script run read them. Add and edit
' run a script named RES_RIMPRESORA through EjecutaNetScript, delete runs SQL directly, and each
' action reloads the grid with PreparaGrid afterwards.
Imports System.Data
Imports SQLCloudV24
Imports System.IO

Public Class MainClass
    ''' <summary>
    ''' scriptsConnectionString points at the database holding formatosdelta scripts, while
    ''' ConnectionString points at the printer data and is also handed to each script.
    ''' </summary>
    Public scriptsConnectionString As String
    Public ConnectionString As String = ""
    'Cloud System requires
    Public sql As New SQLServerTools
    Public sq As New SQLCloud
    Public gf As New GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public MyParameters As String = ""
    ''' <summary>
    ''' Stays empty unless a printer is accepted, so the caller can treat empty as cancelled.
    ''' </summary>
    Public ReturnValue As String = ""


    ''' <summary>
    ''' Blocks until the form closes, after which ReturnValue can be read.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Any failure here is only logged, so the form can still open with an empty grid.
    ''' </summary>
    Private Sub Form3_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            'Establece la cadena de conexión
            sql.SetConnection(ConnectionString)
            'Diseña los controles
            Desing()
            'Inicializa el grid de impresoras
            PreparaGrid()
        Catch ex As Exception
            logErrorFile("Error: " & ex.ToString())
        End Try
    End Sub

    Private Sub btnAgregar_Click(sender As System.Object, e As System.EventArgs) Handles btnAgregar.Click
        ' Add sends no parameters; the grid is reloaded whatever the outcome, since the script may
        ' have changed the table.
        Dim Resultado As String = EjecutaNetScript("RES_RIMPRESORA", "", Uid, Estacion, True, "")
        If Resultado IsNot Nothing AndAlso Resultado.StartsWith("Error: ") Then MessageBox.Show(Resultado, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        PreparaGrid()
    End Sub

    Private Sub btnModificar_Click(sender As System.Object, e As System.EventArgs) Handles btnModificar.Click
        If DataGridView1.SelectedCells Is Nothing Then Exit Sub
        If DataGridView1.SelectedCells.Count = 0 Then Exit Sub
        ' The printer name from the first column of the current row goes to the script as
        ' ?IMPRESORA=name.
        Dim Resultado As String = EjecutaNetScript("RES_RIMPRESORA", "", Uid, Estacion, True, "?IMPRESORA=" & DataGridView1.Rows(DataGridView1.CurrentRow.Index).Cells(0).Value)
        If Resultado IsNot Nothing AndAlso Resultado.StartsWith("Error: ") Then MessageBox.Show(Resultado, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        PreparaGrid()
    End Sub

    Private Sub btnEliminar_Click(sender As System.Object, e As System.EventArgs) Handles btnEliminar.Click
        If DataGridView1.SelectedCells Is Nothing Then Exit Sub
        If DataGridView1.SelectedCells.Count = 0 Then Exit Sub
        Dim Nombre As String = DataGridView1.Rows(DataGridView1.SelectedCells(0).RowIndex).Cells(0).Value.ToString()
        Dim Pregunta As DialogResult = MessageBox.Show("¿Desea eliminar la impresora " & Nombre.Trim & "?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If Pregunta = Windows.Forms.DialogResult.Yes Then
            ' Quotes in the name are doubled so that a name such as O'Neil stays one SQL literal.
            sql.SQLExec("DELETE FROM r_impresoras WHERE impresora = '" & Nombre.Replace("'", "''") & "'")
        End If
        PreparaGrid()
    End Sub

    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click
        If DataGridView1.SelectedCells Is Nothing Then Exit Sub
        If DataGridView1.SelectedCells.Count = 0 Then Exit Sub
        ImpresoraSeleccionada()
    End Sub

    ''' <summary>
    ''' Reads the first column of the first selected cell's row, trims it into ReturnValue and
    ''' closes the form.
    ''' </summary>
    Public Sub ImpresoraSeleccionada()
        'Verifica que haya seleccionado una impresora
        If DataGridView1.SelectedCells Is Nothing Then
            MyMessage("Es necesario que seleccione un impresora")
        Else
            Console.WriteLine(DataGridView1.Rows(DataGridView1.SelectedCells(0).RowIndex).Cells(0).Value.ToString())
            ReturnValue = Trim(DataGridView1.Rows(DataGridView1.SelectedCells(0).RowIndex).Cells(0).Value.ToString())
            Me.Close()
        End If
    End Sub

    Private Sub btnSalir_Click(sender As System.Object, e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Sub PreparaGrid()
        ' The aliases become the grid headers, and the name column must stay first because edit,
        ' delete and accept read Cells(0).
        Dim DataQuery As String = "SELECT  impresora AS 'Impresora',  impresora_windows AS 'Impresora en Windows'" _
                & " FROM r_impresoras" _
                & " ORDER BY  impresora"
        FillGrid(DataQuery)
    End Sub

    Sub FillGrid(ByVal Data As String)
        'Filtra la información en el grid
        Dim DataTable_local As New Object
        DataTable_local = sql.SQLTable("" & Data, ConnectionString)
        DataGridView1.DataSource = DataTable_local
    End Sub

    Private Sub Desing()
        btnAceptar.BackColor = Color.FromArgb(0, 177, 105)
        btnModificar.BackColor = Color.FromArgb(201, 199, 254)
        btnAgregar.BackColor = Color.FromArgb(22, 160, 134)
        btnEliminar.BackColor = Color.FromArgb(205, 97, 85)
        btnSalir.BackColor = Color.FromArgb(109, 122, 138)

        btnAceptar.ForeColor = Color.FromArgb(251, 251, 251)
        btnModificar.ForeColor = Color.FromArgb(251, 251, 251)
        btnAgregar.ForeColor = Color.FromArgb(251, 251, 251)
        btnEliminar.ForeColor = Color.FromArgb(251, 251, 251)
        btnSalir.ForeColor = Color.FromArgb(251, 251, 251)
    End Sub

    ''' <summary>
    ''' Returns the trimmed text, or an empty string when trimming throws, as it does for Nothing.
    ''' </summary>
    Private Function cNull(ByVal dato As String) As String

        Try
            cNull = dato.Trim
        Catch
            cNull = ""
        End Try

    End Function

    Private Sub MyMessage(ByVal mensaje As String)
        ' Parameters are chained as ?key=value pairs: message text, image, title.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub


    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String

        Try
            Dim ST As New SQLCloudTools
            Dim Row As DataTable
            ' Looks up the script by name; only the first matching row is used.
            Row = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            ' An unknown script gives an empty result rather than an error.
            If Row Is Nothing OrElse Row.Rows.Count = 0 Then Return ""

            ' The script's own references, with {app} replaced by AppPath, are added after the
            ' caller's and joined with ";". For example, "a.dll" plus "{app}\b.dll" with AppPath
            ' "C:\X" gives "a.dll;C:\X\b.dll".
            If Referencias <> "" Then
                Referencias &= ";" & Replace(Row.Rows(0).Item("referencias").ToString(), "{app}", AppPath)
            Else
                Referencias &= "" & Replace(Row.Rows(0).Item("referencias").ToString(), "{app}", AppPath)

            End If

            ' usufecha must parse as a date or CDate throws and the catch returns error text.
            ' RunAssembly's output only goes to the console; the caller gets getReturnValue.
            Console.WriteLine(ST.RunAssembly(Row.Rows(0).Item("codigo").ToString(), Procedimiento, CDate(Row.Rows(0).Item("usufecha").ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return ST.getReturnValue()
        Catch ex As Exception
            ' Failures are logged and come back as text instead of an exception; the add and edit
            ' handlers show that text.
            logErrorFile("Error: " & ex.ToString())
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function

    Public Sub logErrorFile(ByVal sData As String)
        sData &= vbCrLf
        ' The date stamp in the name gives one log file per day under AppPath.
        Dim sFilename = String.Format("{0}\Log IMPRESORAS{1:yyyyMMdd}.txt", AppPath, Now())

        Try
            ' A failed write is ignored, but the text is still echoed to the console below.
            File.AppendAllText(sFilename, Now.ToString & " --- " & sData)
        Catch : End Try
        Console.Write(sData)

    End Sub

End Class
