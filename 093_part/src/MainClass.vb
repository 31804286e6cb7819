' Shows the secciones table in a grid and lets the user add, edit or delete sections. On load, the
' form styles the buttons, binds the sql helper to ConnectionString and fills the grid. Each
' button action ends by re-running the same query, so the grid reflects the change. Adding and
' editing run a stored script named RES_MANTSECCIONES, read from formatosdelta through
' scriptsConnectionString, and pass the section code in a ?SECCION= parameter string. Deleting
' runs a DELETE directly after a yes/no prompt, and load errors are appended to a daily log file
' under AppPath.
Imports System.Data.OleDb
Imports SQLCloudV24

Partial Public Class MainClass
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Used to read stored scripts from formatosdelta and forwarded to the script runner; section
	''' data goes through ConnectionString instead.
	''' </summary>
	Public scriptsConnectionString As String
	Public ConnectionString As String = ""
	Public sql As New SQLCloudV24.SQLServerTools
	Public gf As New SQLCloudV24.GlobalFunctions

	Public AppPath As String = ""
	Public Uid As String = ""
	Public Estacion As String = ""
	Public MyParameters As String = ""
  
	''' <summary>
	''' Builds the controls, then blocks in ShowDialog until the form is closed.
	''' </summary>
	Sub Main()
		Me.InitializeComponent()
		Me.ShowDialog()
	End Sub
	Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      Desing
      ' The delete handler's SQLExec relies on this binding, while FillGrid passes
      ' ConnectionString explicitly.
      sql.SetConnection(ConnectionString)
			PreparaGrid()
    Catch ex As Exception
      logErrorFile("Error: " & ex.ToString)
    End Try
  End Sub

	Public Sub PreparaGrid()
		' The aliases become the grid headers; column 0 holds the section code that the edit and
		' delete handlers read back.
		Dim sSql As String = "SELECT  " & _
							 "seccion As 'Seccion',  " & _
							 "mesainicial As 'Mesa Inicial',  " & _
							 "mesafinal As 'Mesa Final',  " & _
                             "fumar As 'Fumar'  " & _
                             "FROM secciones  " & _
							 "ORDER BY  " & _
							 "seccion"
		FillGrid(sSql)
	End Sub

	Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
		' An empty SECCION value tells the script to create a section rather than edit one.
		Call EjecutaNetScript("RES_MANTSECCIONES", "", Uid, Estacion, True, "?SECCION=")
		PreparaGrid()
	End Sub

	Private Sub btnModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificar.Click
        If DataGrid.SelectedCells Is Nothing Then Exit Sub
        If DataGrid.SelectedCells.Count = 0 Then Exit Sub
        ' Edit takes the code from the current row, whereas delete uses the row of the first
        ' selected cell.
        Call EjecutaNetScript("RES_MANTSECCIONES", "", Uid, Estacion, True, "?SECCION=" & DataGrid.Rows(DataGrid.CurrentRow.Index).Cells(0).Value)
		PreparaGrid()
	End Sub

	Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
		Dim seccion As String
        If DataGrid.SelectedCells Is Nothing Then Exit Sub
        If DataGrid.SelectedCells.Count = 0 Then Exit Sub

        seccion = DataGrid.Rows(DataGrid.SelectedCells(0).RowIndex).Cells(0).Value.ToString
		If MessageBox.Show("¿Desea eliminar la seccion " & seccion.Trim & "?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
			' Single quotes are doubled so a code like O'X stays inside the string literal.
			sql.SQLExec("DELETE FROM secciones WHERE seccion = '" & seccion.Replace("'", "''") & "'")
		End If

		PreparaGrid()
	End Sub

	Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
		Close()
	End Sub

	
	Sub Desing()
		btnNuevo.BackColor = Color.FromArgb(22, 160, 134)
		btnEliminar.BackColor = Color.FromArgb(205, 97, 85)
		btnCancelar.BackColor = Color.FromArgb(99, 110, 114)
		btnModificar.BackColor = Color.FromArgb(201, 199, 254)

		btnNuevo.ForeColor = Color.FromArgb(255, 255, 255)
		btnEliminar.ForeColor = Color.FromArgb(255, 255, 255)
		btnCancelar.ForeColor = Color.FromArgb(255, 255, 255)
		btnModificar.ForeColor = Color.FromArgb(255, 255, 255)
  End Sub
    
    Sub FillGrid(ByVal Data As String)
        ' The grid shows whatever table the query returns, so the column order comes from the
        ' SELECT.
        DataGrid.DataSource = sql.SQLTable("" & Data, ConnectionString)
    End Sub


    ''' <summary>
    ''' Trims the value; a Nothing input makes Trim throw, which is caught and returns an empty
    ''' string.
    ''' </summary>
    Private Function cNull(ByVal dato As String) As String
        Try
            Return dato.Trim
        Catch
            Return ""
        End Try
    End Function


    Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim t As DataTable
            Dim sqlt As New SQLCloudTools
            ' The script source, compile timestamp and references are found by procedure name;
            ' with no matching row, nothing runs and an empty string is returned.
            t = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If t Is Nothing OrElse (t.Rows.Count = 0) Then Return ""
            ' Caller references come first, then the stored ones after a semicolon, with {app}
            ' replaced; "a.dll" plus "{app}\b.dll" with AppPath C:\X gives "a.dll;C:\X\b.dll".
            If Referencias <> "" Then Referencias &= ";" & Replace(t.Rows(0)("referencias").ToString(), "{app}", AppPath) Else Referencias = "" & Replace(t.Rows(0)("referencias").ToString(), "{app}", AppPath)
            ' The run output only goes to the console; usufecha must parse as a date or CDate
            ' throws into the catch below.
            Console.WriteLine(sqlt.RunAssembly(t.Rows(0)("codigo").ToString(), Procedimiento, CDate(t.Rows(0)("usufecha").ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return sqlt.getReturnValue()
        Catch ex As Exception
            ' Failures are shown to the user and come back as text instead of being thrown.
            Dim msg As String = "Error: " & ex.Message &
                  vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return msg
        End Try
    End Function


    Sub logErrorFile(ByVal sData As String)
        sData &= vbNewLine
        ' The yyyyMMdd stamp taken from Now gives one log file per day, appended to across runs.
        Dim s As Object = String.Format("{0}\Log BUSQUEDASELCCIONES{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' Write failures are ignored, and the text is still echoed to the console.
            System.IO.File.AppendAllText(s, Now.ToString & " --- " & sData)
        Catch

        End Try
        Console.Write(sData)
    End Sub

End Class
