' A Windows Forms dialog that edits one row of delimiter characters in the jsonCaracteres table:
' the load event fills six text boxes from that row, the keypress handlers limit what can be
' typed, and Accept checks every box and then replaces the row. The shared sql object carries both
' the connection set in Main and the insert being built, so each insert runs Reset, CreateInsert,
' then AddField calls, then Exec, in that order. Save failures put back the rows read just before
' the delete. Errors go to a daily log file, and user messages are shown by running the script
' named MENSAJE through EjecutaNetScript.
Imports SQLCloudV24

Public Class MainClass
    Inherits System.Windows.Forms.Form

    'Variables generales para las conexiones y accesos a los recursos
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Base folder for the log files under Temp, and the text that replaces {app} in script
    ''' references.
    ''' </summary>
    Public AppPAth As String = ""
    Public ReturnValue As String = ""
    ''' <summary>
    ''' One instance shared by every database call on the form; Main gives it ConnectionString, so
    ''' the caller must set that field before calling Main.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    Public gf As New SQLCloudV24.GlobalFunctions
    Public AppPathTemp As String = ""

    Private count As Integer = 0
    Public MyParameters As String = ""
    ''' <summary>
    ''' Passed as the station to every script run.
    ''' </summary>
    Public Estacion As String
    ''' <summary>
    ''' Written to the usuario column on save and passed to every script run.
    ''' </summary>
    Public uid As String = ""
    ''' <summary>
    ''' Connection used to look up scripts in formatosdelta; it is also passed on to RunAssembly.
    ''' </summary>
    Public scriptsConnectionString As String

    ''' <summary>
    ''' The order matters: the connection must exist before ShowDialog, because showing the form
    ''' raises Load and Load queries the table. ShowDialog blocks until the form closes.
    ''' </summary>
    Public Sub Main()
        sql.SetConnection(ConnectionString)
        InitializeComponent()
        ShowDialog()
    End Sub

    ''' <summary>
    ''' Resize state: the minimum size the form may shrink to and the size seen on the previous
    ''' resize, which AjustaControlesForm needs in order to compute percentages.
    ''' </summary>
    Dim anchoMinimo As Single
    Dim altoMinimo As Single
    Dim altoAnterior As Single
    Dim anchoAnterior As Single
    'esta rutina debe alimentarse desde el procedimiento Form_Resize del formulario
    'mandando el nombre de la forma y los valores height y width iniciales
    Private Sub frmReemplazo_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Fills the text boxes before the form first appears.
        cargaDatos()
    End Sub
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        'validar los valores iniciales
        If anchoAnterior = 0 Then
            ' Zero means no resize has been seen yet, so the current size becomes the baseline and
            ' 80% of it the minimum; anchoMinimo is taken from Width and altoMinimo from Height.
            anchoAnterior = Me.Width
            anchoMinimo = Me.Width * 0.8
        End If
        If altoAnterior = 0 Then
            ' The stored baseline is 20 less than the real height, so the first call to
            ' AjustaControlesForm sees a height change. Example: Height 520 stores 500, giving
            ' porHeight 4 and moving a control at Top 100 to Top 104.
            altoAnterior = Me.Height - 20
            altoMinimo = Me.Height * 0.8
        End If

        If Me.Height < altoMinimo Then
            Me.Height = altoMinimo
        End If
        If Me.Width < anchoMinimo Then
            Me.Width = anchoMinimo
        End If

        '** el alto el ancho tambien
        If Me.WindowState <> FormWindowState.Maximized Then
            If Me.Height < altoMinimo Then
                Me.Height = altoMinimo - 100
            End If
            If Me.Width < anchoMinimo Then
                Me.Width = anchoMinimo - 100
            End If
        End If
        ' altoAnterior and anchoAnterior are nonzero by now, which keeps the divisions in
        ' AjustaControlesForm defined.
        AjustaControlesForm(Me, altoAnterior, anchoAnterior)
        ' The size after clamping becomes the baseline for the next resize, so each call scales
        ' only by the change since the last one.
        altoAnterior = Me.Height
        anchoAnterior = Me.Width
    End Sub
    ''' <summary>
    ''' Scales each direct child's position, size and font by the percentage change since the
    ''' previous size. Nested controls are not visited, so they keep their size inside their scaled
    ''' parent.
    ''' </summary>
    Public Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        Dim ctrl As Control
        Dim porHeight As Double
        Dim porWidth As Double
        Dim Tamaño As Single
        ' When the size is unchanged, nothing happens and no fonts are rebuilt.
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            'Se obtiene el porcentaje de cambio de este Alto y del ancho
            porHeight = ((Formulario.Height - AntHeight) * 100) / AntHeight
            ' Example: AntWidth 800 and Width 1000 give porWidth 25, so a control at Left 40 moves
            ' to 50 and a Width of 200 becomes 250.
            porWidth = ((Formulario.Width - AntWidth) * 100) / AntWidth
            'aqui se modifica el alto, ancho, izquierda y arriba de control 
            'segun el procentaje de cambio obtenido
            For Each ctrl In Formulario.Controls
                ' Top and Height follow the height percentage, while Left and Width follow the
                ' width percentage.
                ctrl.Top = ctrl.Top + ((porHeight * ctrl.Top) / 100)
                ctrl.Left = ctrl.Left + ((porWidth * ctrl.Left) / 100)
                ctrl.Width = ctrl.Width + ((porWidth * ctrl.Width) / 100)
                ctrl.Height = ctrl.Height + ((porHeight * ctrl.Height) / 100)
                'aqui de deja un porcentaje para dejar el texto 
                'en el mismo porceteje del formulario
                Tamaño = ctrl.Font.Size + ((porWidth * 0.8 * ctrl.Font.Size) / 100)
                'Finalmente se asigna el tamaño de letra al control 
                Dim fuenteAnterior As Font = ctrl.Font
                ' Font growth uses 80% of the width percentage only. Example: porWidth 25 turns a
                ' 10 pt font into 10 + 2 = 12 pt.
                ctrl.Font = New Font(ctrl.Font.FontFamily, Tamaño, ctrl.Font.Style)
                ' The form's own font may be shared by controls that inherit it, so only fonts
                ' that differ from it are disposed after being replaced.
                If fuenteAnterior IsNot Formulario.Font Then fuenteAnterior.Dispose()
            Next
        End If
    End Sub
    Private Sub cargaDatos()
        Try
            ' Only the first row is read. With no rows, the boxes keep their designer text.
            Dim dt As DataTable = sql.SQLTable("SELECT * FROM jsonCaracteres")
            If dt.Rows.Count > 0 Then
                txtComillaD.Text = cNull(dt.Rows(0).Item("ComillaDoble"))
                txtCorcheteA.Text = cNull(dt.Rows(0).Item("corcheteA"))
                txtCorcheteC.Text = cNull(dt.Rows(0).Item("corcheteC"))
                txtLlaveA.Text = cNull(dt.Rows(0).Item("llaveA"))
                txtLlaveC.Text = cNull(dt.Rows(0).Item("llaveC"))
                txtDosPuntos.Text = cNull(dt.Rows(0).Item("dosPuntos"))
            End If
            dt.Dispose()
        Catch ex As Exception
            ' Load errors are logged only, and the form still opens.
            logErrorFile("Error al cargar los datos: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the trimmed text of a value, and "" when ToString throws, as it does for Nothing.
    ''' </summary>
    Public Function cNull(dato As Object) As String
        Try
            Return dato.ToString().Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub
    Private Sub txtLlaveA_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLlaveA.KeyPress
        ' Handled = True throws the key away, so letters and digits are blocked and punctuation,
        ' symbols and control keys such as Backspace get through. The same rule applies to all six
        ' boxes.
        e.Handled = validaCaracter(e.KeyChar)
    End Sub
    Private Sub txtLlaveC_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLlaveC.KeyPress
        e.Handled = validaCaracter(e.KeyChar)
    End Sub
    Private Sub txtCorcheteA_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCorcheteA.KeyPress
        e.Handled = validaCaracter(e.KeyChar)
    End Sub
    Private Sub txtCorcheteC_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCorcheteC.KeyPress
        e.Handled = validaCaracter(e.KeyChar)
    End Sub
    Private Sub txtComillaD_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtComillaD.KeyPress
        e.Handled = validaCaracter(e.KeyChar)
    End Sub
    Private Sub txtDosPuntos_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDosPuntos.KeyPress
        e.Handled = validaCaracter(e.KeyChar)
    End Sub
    ''' <summary>
    ''' True means "reject". The caller stores it directly in e.Handled.
    ''' </summary>
    Private Function validaCaracter(byval e As Char) As Boolean
        If Char.IsDigit(e) Then
            Return True
        ElseIf Char.IsLetter(e) Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Saves only when every box holds a non-blank value.
        If Valida() Then
            Guarda()
        End If
    End Sub
    ''' <summary>
    ''' Checks the boxes in a fixed order and stops at the first blank one, showing a message and
    ''' putting focus there. Blank means empty after trimming, so a box holding only spaces fails.
    ''' </summary>
    Private Function Valida() As Boolean
        If cNull(txtLlaveA.Text) = "" Then
            ' Script parameters are passed as one string of ?-separated key=value pairs.
            Me.EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, llave no valida?Imagen=4?Titulo=FenriBex POS")
            txtLlaveA.Focus()
            Return False
        End If
        If cNull(txtLlaveC.Text) = "" Then
            Me.EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, llave no valida?Imagen=4?Titulo=FenriBex POS")
            txtLlaveC.Focus()
            Return False
        End If
        If cNull(txtCorcheteA.Text) = "" Then
            Me.EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, corchete no valida?Imagen=4?Titulo=FenriBex POS")
            txtCorcheteA.Focus()
            Return False
        End If
        If cNull(txtCorcheteC.Text) = "" Then
            Me.EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, corchete no valida?Imagen=4?Titulo=FenriBex POS")
            txtCorcheteC.Focus()
            Return False
        End If
        If cNull(txtComillaD.Text) = "" Then
            Me.EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, comilla doble no valida?Imagen=4?Titulo=FenriBex POS")
            txtComillaD.Focus()
            Return False
        End If
        If cNull(txtDosPuntos.Text) = "" Then
            Me.EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, dos puntos no valido?Imagen=4?Titulo=FenriBex POS")
            txtDosPuntos.Focus()
            Return False
        End If
        Return True
    End Function
    Private Sub Guarda()
        Dim msg As String
        Dim dtAnterior As DataTable = Nothing
        Try
            ' Snapshot of the current rows, taken before the delete so restauraDatos can write
            ' them back if the insert fails.
            dtAnterior = sql.SQLTable("SELECT * FROM jsonCaracteres")
            ' The table is emptied first so that exactly one row remains after the insert.
            sql.SQLExec("DELETE FROM jsonCaracteres")
            ' Clears any field list left in the shared sql object by an earlier insert.
            sql.Reset()
            sql.CreateInsert("jsonCaracteres")
            sql.AddField("usuario", uid)
            ' The date and time are stored as separate text values, formatted like 20240131 and
            ' 14:05:09.
            sql.AddField("usufecha", Now().ToString("yyyyMMdd"))
            sql.AddField("usuhora", Now().ToString("HH:mm:ss"))
            sql.AddField("llaveA", cNull(txtLlaveA.Text))
            sql.AddField("llaveC", cNull(txtLlaveC.Text))
            sql.AddField("corcheteA", cNull(txtCorcheteA.Text))
            sql.AddField("corcheteC", cNull(txtCorcheteC.Text))
            sql.AddField("ComillaDoble", cNull(txtComillaD.Text))
            sql.AddField("dosPuntos", cNull(txtDosPuntos.Text))
            ' Exec returns the text "Ok." on success. Any other text is treated as the error
            ' message.
            msg = sql.Exec()
            If msg <> "Ok." Then
                logErrorFile("Error al guardar: " & msg)
                ' Rewrites the snapshot before telling the user, so the table is not left empty.
                restauraDatos(dtAnterior)
                EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error al guardar: " & msg & "?Imagen=1?Titulo=FenriBex POS")
                Return
            End If
            ' The form closes only after a successful insert.
            Me.Close()
        Catch ex As Exception
            ' An exception is logged and the previous row put back; no message is shown and the window stays open.
            logErrorFile("Error al guardar: " & ex.ToString)
            restauraDatos(dtAnterior)
        End Try


    End Sub

    ''' <summary>
    ''' Inserts each snapshot row back one by one, using the column names the SELECT returned.
    ''' Nothing is done for a Nothing table, which is the case when the snapshot query itself threw.
    ''' </summary>
    Private Sub restauraDatos(dt As DataTable)
        If dt Is Nothing Then Return
        Try
            For Each row As DataRow In dt.Rows
                sql.Reset()
                sql.CreateInsert("jsonCaracteres")
                For Each col As DataColumn In dt.Columns
                    ' Null columns are left out of the insert, so they get the table default.
                    If IsDBNull(row(col)) Then Continue For
                    If TypeOf row(col) Is DateTime Then
                        ' Dates are written as yyyyMMdd, the same form Guarda stores, so any time
                        ' of day is dropped.
                        sql.AddField(col.ColumnName, CDate(row(col)).ToString("yyyyMMdd"))
                    Else
                        sql.AddField(col.ColumnName, row(col).ToString())
                    End If
                Next
                ' The result of every restore insert is logged, including "Ok.".
                logErrorFile(sql.Exec())
            Next
        Catch ex As Exception
            ' An error stops the restore at that row, and later rows are not written.
            logErrorFile("Error al restaurar: " & ex.ToString)
        End Try
    End Sub

    Private Sub ValidaTabla()
        Dim Script As String = "IF  NOT EXISTS (SELECT * FROM sys.tables WHERE Name = N'jsonCaracteres' AND type ='U') "
        Script = Script & "CREATE TABLE jsonCaracteres("
        Script = Script & "llaveA nvarchar(1) Not NULL,"
        Script = Script & "llaveC nvarchar(1) Not NULL,"
        Script = Script & "corcheteA nvarchar(1) Not NULL,"
        Script = Script & "corcheteC nvarchar(1) Not NULL,"
        Script = Script & "ComillaDoble nvarchar(1) Not NULL,"
        Script = Script & "dosPuntos nvarchar(1) Not NULL,"
        Script = Script & "usuario nvarchar(50), "
        Script = Script & "usufecha datetime, "
        Script = Script & "usuhora nvarchar(10)) "
        logErrorFile(sql.SQLExec(Script))

        Dim ejecuta As String = ""
        ejecuta = "IF NOT EXISTS(SELECT * FROM sys.tables WHERE name = 'entradasJson' AND type = 'U')"
        ejecuta = ejecuta & "CREATE TABLE entradasJson("
        ejecuta = ejecuta & "guid nvarchar(36),"
        ejecuta = ejecuta & "fecha date,"
        ejecuta = ejecuta & "tipo nvarchar(1),"
        ejecuta = ejecuta & "dest nvarchar(36)"
        ejecuta = ejecuta & ")"
        Console.WriteLine(sql.SQLExec(ejecuta))

        ejecuta = "IF NOT EXISTS(SELECT * FROM sys.tables WHERE name = 'entpartJson' AND type = 'U')"
        ejecuta = ejecuta & "CREATE TABLE entpartJson("
        ejecuta = ejecuta & "sku nvarchar(50),"
        ejecuta = ejecuta & "qty float,"
        ejecuta = ejecuta & "price float,"
        ejecuta = ejecuta & "guid nvarchar(36)"
        ejecuta = ejecuta & ")"
        Console.WriteLine(sql.SQLExec(ejecuta))

        'Creacion de indices --guid,fecha,tipo
        ejecuta = "IF NOT EXISTS("
        ejecuta = ejecuta & "SELECT * FROM sys.indexes "
        ejecuta = ejecuta & "WHERE OBJECT_NAME(OBJECT_ID) =N'entradasJson' "
        ejecuta = ejecuta & "AND name = 'idx_entradasJson_guid')"
        ejecuta = ejecuta & "CREATE NONCLUSTERED INDEX idx_entradasJson_guid "
        ejecuta = ejecuta & " ON entradasJson (guid) "
        Console.WriteLine(sql.SQLExec(ejecuta))

        ejecuta = "IF NOT EXISTS("
        ejecuta = ejecuta & "SELECT * FROM sys.indexes "
        ejecuta = ejecuta & "WHERE OBJECT_NAME(OBJECT_ID) =N'entradasJson' "
        ejecuta = ejecuta & "AND name = 'idx_entradasJson_fecha')"
        ejecuta = ejecuta & "CREATE NONCLUSTERED INDEX idx_entradasJson_fecha "
        ejecuta = ejecuta & " ON entradasJson (fecha) "
        Console.WriteLine(sql.SQLExec(ejecuta))

        ejecuta = "IF NOT EXISTS("
        ejecuta = ejecuta & "SELECT * FROM sys.indexes "
        ejecuta = ejecuta & "WHERE OBJECT_NAME(OBJECT_ID) =N'entradasJson' "
        ejecuta = ejecuta & "AND name = 'idx_entradasJson_tipo')"
        ejecuta = ejecuta & "CREATE NONCLUSTERED INDEX idx_entradasJson_tipo "
        ejecuta = ejecuta & " ON entradasJson (tipo) "
        Console.WriteLine(sql.SQLExec(ejecuta))

        ejecuta = "IF NOT EXISTS("
        ejecuta = ejecuta & "SELECT * FROM sys.indexes "
        ejecuta = ejecuta & "WHERE OBJECT_NAME(OBJECT_ID) =N'entpartJson' "
        ejecuta = ejecuta & "AND name = 'idx_entpartJson_sku')"
        ejecuta = ejecuta & "CREATE NONCLUSTERED INDEX idx_entpartJson_sku "
        ejecuta = ejecuta & " ON entpartJson (sku) "
        Console.WriteLine(sql.SQLExec(ejecuta))

        ejecuta = "IF NOT EXISTS("
        ejecuta = ejecuta & "SELECT * FROM sys.indexes "
        ejecuta = ejecuta & "WHERE OBJECT_NAME(OBJECT_ID) =N'entpartJson' "
        ejecuta = ejecuta & "AND name = 'idx_entpartJson_guid')"
        ejecuta = ejecuta & "CREATE NONCLUSTERED INDEX idx_entpartJson_guid "
        ejecuta = ejecuta & " ON entpartJson (guid) "
        Console.WriteLine(sql.SQLExec(ejecuta))

    End Sub
    ''' <summary>
    ''' Appends a timestamped line to today's file, named like logRemplazoJson20240131.txt, and
    ''' echoes it to the console.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        Dim Archivo As Object

        sData = sData & vbCrLf
        ' Housekeeping: only the file dated exactly ten days back is deleted, so older files stay
        ' when no entry was logged on that day.
        Archivo = String.Format("{0}\Temp\logRemplazoJson{1:yyyyMMdd}.txt", AppPAth, Now.AddDays(-10))
        If System.IO.File.Exists(Archivo) = True Then
            System.IO.File.Delete(Archivo)
        End If
        Archivo = String.Format("{0}\Temp\logRemplazoJson{1:yyyyMMdd}.txt", AppPAth, Now)
        Try
            ' Write failures are ignored, so logging never throws to the caller; the console copy
            ' below is still written.
            System.IO.File.AppendAllText(Archivo, Now.ToString & " --- " & sData)
        Catch exN As Exception

        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub

    ''' <summary>
    ''' Looks up a script by name and runs it, returning the script's return value. It returns ""
    ''' when the name is not found, and an error text instead of throwing.
    ''' </summary>
    Public Function EjecutaNetScript(Procedimiento As String, Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional NetObject As Object = Nothing) As String
        Try
            Dim sqlc As New SQLCloudTools
            ' Single quotes in the name are doubled, so the name is kept as one SQL string
            ' literal.
            Dim dtFormato As DataTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If dtFormato Is Nothing OrElse dtFormato.Rows.Count = 0 Then
                Return ""
            End If
            If Referencias <> "" Then
                ' The stored reference list is added after any references the caller passed,
                ' separated by ";", with {app} replaced by the application path.
                Referencias = Referencias & ";" & Replace(dtFormato.Rows(0).Item("referencias").ToString, "{app}", AppPAth)
            Else
                Referencias = "" & Replace(dtFormato.Rows(0).Item("referencias").ToString, "{app}", AppPAth)
            End If
            ' The stored code, its usufecha value and the joined references go to RunAssembly. Its
            ' text output only goes to the console.
            Console.WriteLine(sqlc.RunAssembly(dtFormato.Rows(0).Item("codigo").ToString, Procedimiento, dtFormato.Rows(0).Item("usufecha").ToString, Referencias, uid, Estacion, AppPAth, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            ' The caller gets the value the script set, not the text RunAssembly returned.
            Return sqlc.getReturnValue
        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

End Class
