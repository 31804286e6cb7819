''' <summary>
''' Lists the '.NET program' entries whose format name starts with "wr_" in a grid and runs the
''' selected one as a script stored in the database. The public connection, user, station and path
''' fields must be set before Main runs, because Main binds the SQL helper and fills the grid before
''' showing the form modally. The update button rebuilds the script name, runs it through
''' EjecutaNetScript, then runs a "Mensaje" script to report the result. On each resize, every
''' control on the form is scaled by the same percentage as the form itself.
''' </summary>
Public Class MainClass

    Public ConnectionString As String = ""

    Public scriptsConnectionString As String

    Public Uid As String = ""

    Public Estacion As String = ""

    Public AppPath As String = ""

    Public MyParameters As String = ""

    Public ReturnValue As String = ""

    '*** Conexiones ****

    Public sql As New SQLCloudV24.SQLServerTools
    Public gf As New SQLCloudV24.GlobalFunctions

    Public Sub Main()

        Me.InitializeComponent()

        sql.SetConnection(ConnectionString)

        RefreshGrid()

        Me.ShowDialog()

    End Sub

    Public Sub RefreshGrid()

        Dim row As DataRow
        Dim index As Int32
        Dim vdt As DataTable

        vdt = sql.SQLTable("SELECT formato, descrip FROM formatosdelta WHERE tipo = 'Programa .NET' AND formato Like 'wr_%'", ConnectionString)

        ' New rows are appended to whatever the grid already holds.
        For Each row In vdt.Rows
            ' If a row throws, for example because formato is shorter than three characters, it is
            ' skipped silently, but the grid row already added by Rows.Add stays with empty cells.
            Try
                index = DataGridView1.Rows.Add()
                ' Drops the first three characters, so "wr_Ventas" is shown as "Ventas".
                DataGridView1.Rows(index).Cells("Reporte").Value = row("formato").ToString().Remove(0, 3)
                DataGridView1.Rows(index).Cells("Descripcion").Value = row("descrip")

            Catch ex As Exception
            End Try
        Next

    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click

        Dim pReporte As Object
        Dim lResult As Object

        ' Without a selected row, nothing runs.
        If DataGridView1.CurrentRow Is Nothing Then Exit Sub

        pReporte = DataGridView1.CurrentRow.Cells("Reporte").Value

        ' Puts the prefix back, so "Ventas" is looked up as "WR_Ventas".
        lResult = EjecutaNetScript("WR_" & pReporte, "", Uid, Estacion, True, "", Nothing)

        If lResult = "Ok." Then

            ' The message script takes its parameters as one string of "?Key=Value" pairs joined
            ' end to end.
            EjecutaNetScript("Mensaje", "", Uid, Estacion, True, "?Mensaje=Reporte Actualizado." & "?Titulo=FenriBex POS" & "?Imagen=1")

        ElseIf lResult = "Sin Datos." Then

            EjecutaNetScript("Mensaje", "", Uid, Estacion, True, "?Mensaje=Reporte sin datos. No se actualizo" & "?Titulo=FenriBex POS" & "?Imagen=2")

        ElseIf lResult = "Error." Then

            EjecutaNetScript("Mensaje", "", Uid, Estacion, True, "?Mensaje=Ocurrio un error con el reporte." & "?Titulo=FenriBex POS" & "?Imagen=4")

        Else

            ' Any other text ends up here and is shown as the message: the empty string for a
            ' missing script, or the "Error: ..." text from EjecutaNetScript's catch, which does
            ' not equal "Error.".
            EjecutaNetScript("Mensaje", "", Uid, Estacion, True, "?Mensaje=" & lResult & "?Titulo=FenriBex POS?Imagen=4")

        End If


    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, _
                                 ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, _
                                 Optional ByVal NetObject As Object = Nothing) As String


        Try

            Dim pScript As DataTable
            Dim vc1 As New SQLCloudV24.SQLCloudTools

            ' Single quotes in the name are doubled so they stay inside the SQL literal. The
            ' script row is read through scriptsConnectionString, not ConnectionString.
            pScript = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + Replace(Procedimiento, "'", "''") + "'", scriptsConnectionString)

            ' A missing script returns the empty string without running anything.
            If pScript Is Nothing OrElse pScript.Rows.Count = 0 Then Return ""

            ' The caller's references come first, then the stored ones with {app} replaced by
            ' AppPath, joined by ";". For example, "a.dll" plus "{app}\b.dll" with AppPath "C:\P"
            ' gives "a.dll;C:\P\b.dll".
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(pScript.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(pScript.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If

            'Compila o Ejecuta el Script Deseado
            Console.WriteLine(vc1.RunAssembly(pScript.Rows(0)("codigo").ToString, Procedimiento, _
                                              CDate(pScript.Rows(0)("usufecha").ToString), _
                                              Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, _
                                              MyParameters, Nothing, "", scriptsConnectionString))

            ' The result is the value read from the tool after RunAssembly. RunAssembly's own
            ' return value is only written to the console.
            Return vc1.getReturnValue

        Catch ex As Exception

            ' Every exception is turned into text that starts with "Error: " instead of being
            ' rethrown.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"

        End Try

    End Function

    ''' <summary>
    ''' These hold the last recorded size and the minimum size; zero means nothing has been recorded
    ''' yet.
    ''' </summary>
    Private anteriorHeight, anteriorHeightMin As Single
    Private anteriorWidth, anteriorWidthMin As Single


    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'Si no ha sido inicializado no redimensiona
        If anteriorWidth = 0 Then
            ' On the first resize, the current width is recorded and 80% of it becomes the
            ' minimum.
            anteriorWidth = Me.Width
            anteriorWidthMin = Me.Width * 0.8
        End If
        If anteriorHeight = 0 Then
            anteriorHeight = Me.Height - 20
            anteriorHeightMin = Me.Height * 0.8
        End If

        ' Keeps the form from shrinking below the recorded minimums.
        If Me.Height < anteriorHeightMin Then Me.Height = anteriorHeightMin
        If Me.Width < anteriorWidthMin Then Me.Width = anteriorWidthMin

        If Me.WindowState <> FormWindowState.Maximized Then
            'Permite reducir la consola
            If Me.Height < anteriorHeightMin Then Me.Height = anteriorHeightMin - 100
            If Me.Width < anteriorWidthMin Then Me.Width = anteriorWidthMin - 100
        End If

        'Llamada a la rutina que se encargar de redimencionar los controles
        'del formulario.
        AjustaControlesForm(Me, anteriorHeight, anteriorWidth)

        'Avizora el Alto actual
        anteriorHeight = Me.Height
        'Avizora el Ancho actual
        anteriorWidth = Me.Width
    End Sub

    ''' <summary>
    ''' Moves and resizes each direct child of the form by the percentage change from the previous
    ''' size. For example, a width change from 800 to 1000 is 25%, so a control at Left 100 with
    ''' Width 200 becomes Left 125 with Width 250. Controls nested inside containers are not
    ''' visited.
    ''' </summary>
    Public Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, _
                                   ByVal AntWidth As Single)

        Dim PorcCambioAlto, PorcCambioAncho As Double

        'Si las dimensiones de ventana son distintas de las refrencia
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            'Calcula el porcentaje del cambio del alto
            PorcCambioAlto = ((Formulario.Height - AntHeight) * 100) / AntHeight
            'Calcula el porcentaje del cambio del ancho
            PorcCambioAncho = ((Formulario.Width - AntWidth) * 100) / AntWidth
            Dim Ctrl As Control
            'Por cada componente en el formulario...
            For Each Ctrl In Formulario.Controls

                'Y su posición actual
                Ctrl.Top = Ctrl.Top + (PorcCambioAlto * Ctrl.Top) / 100
                Ctrl.Left = Ctrl.Left + (PorcCambioAncho * Ctrl.Left) / 100

                'Incrementa el ancho de acuerdo al porcentaje de cambio de ancho de la
                'ventana. Incrementa el alto de acuerdo al porcentaje de incremento en el
                'alto de la ventana.
                Ctrl.Width = Ctrl.Width + (PorcCambioAncho * Ctrl.Width) / 100
                Ctrl.Height = Ctrl.Height + (PorcCambioAlto * Ctrl.Height) / 100
            Next
        End If

    End Sub

End Class
