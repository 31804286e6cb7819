' Creates or edits a row in r_impresoras that links a printer name to one of the Windows printers
' installed on this machine. On load it points the SQL helper at ConnectionString, styles the
' buttons and fills the combo with installed printers. When MyParameters carries IMPRESORA, it
' loads that row and locks the name. Accept validates both fields, then inserts or updates by
' name, and closes only after a successful save. User messages run through the MENSAJE script
' stored in the scripts database, and errors go to a daily log under AppPath.
Imports SQLCloudV24
Imports System.Drawing.Printing
Imports System.IO

Public Class MainClass
    Public scriptsConnectionString As String
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public MyParameters As String = ""
    ''' <summary>
    ''' Result of the last save; the accept handler reads it right after calling GuardaImpresora.
    ''' </summary>
    Private guardadoOk As Boolean = False


    ''' <summary>
    ''' The public fields (both connection strings, AppPath, MyParameters, Uid, Estacion) must be
    ''' set before this call, because the Load handler and the message script read them.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub Form4_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            sql.SetConnection(ConnectionString)
            Desing()
            preparaCombo()
        Catch ex As Exception
            logErrorFile("Error: " & ex.ToString)
        End Try
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If VerificarLlenado() <> "Ok." Then Exit Sub
        GuardaImpresora()
        If Not guardadoOk Then Exit Sub
        Me.Close()
    End Sub

    Public Sub GuardaImpresora()

        If VerificarLlenado() <> "Ok." Then Exit Sub

        ' Looks up the trimmed name with single quotes doubled, so Caja'1 is sent as 'Caja''1' and
        ' stays one literal.
        Dim dt = sql.SQLTable("SELECT * FROM r_impresoras WHERE Impresora = '" & Replace(cNull(txtImpresora.Text), "'", "''") & "'", ConnectionString)
        Dim r As String = ""

        sql.Reset()

        ' With no row, an insert is built that also carries the name. Otherwise an update is
        ' built, filtered on the same escaped name. impresora_windows is added in both cases.
        If dt.Rows.Count = 0 Then
            sql.CreateInsert("r_impresoras")
            sql.AddField("Impresora", cNull(txtImpresora.Text))
        Else
            sql.CreateUpdate("r_impresoras", "Impresora = '" & Replace(cNull(txtImpresora.Text), "'", "''") & "'")
        End If

        sql.AddField("impresora_windows", cNull(ComboBox1.Text))

        r = sql.Exec()
        guardadoOk = (r = "Ok.")
        ' A failed save is logged and shown to the user. btnAceptar keeps the dialog open.
        If r <> "Ok." Then
            logErrorFile("Error: Error al crear el query ---> " & sql.CreateQuery())
            MyMessage("No fue posible guardar la impresora")
        End If
    End Sub

    ''' <summary>
    ''' Returns "Ok." when both fields have text. Otherwise it shows a message, focuses the empty
    ''' control and returns "". Text is tested untrimmed, while GuardaImpresora stores the trimmed
    ''' value.
    ''' </summary>
    Public Function VerificarLlenado() As String
        VerificarLlenado = "Ok."


        If txtImpresora.Text = "" Then
            MyMessage("Es necesario que indique el nombre de la impresora")
            txtImpresora.Focus()
            Return ""
        End If
        If ComboBox1.Text = "" Then
            MyMessage("Es necesario que indique la impresora de windows relacinada")
            ComboBox1.Focus()
            Return ""
        End If
    End Function

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Public Sub preparaCombo()
        Dim PrinterName As String = ObtieneParametro("IMPRESORA")

        ' The installed printers are listed before any saved row is read, so a stored Windows
        ' printer is set on a combo that is already filled.
        fillPrintersOnComboBox()

        ' An empty parameter means a new printer. In that case the form keeps its default title
        ' and the name stays editable.
        If PrinterName <> "" Then
            Me.Text = "Editando impresora: " & PrinterName

            llenaCombo("SELECT  * FROM r_impresoras WHERE Impresora = '" & Replace(PrinterName, "'", "''") & "' ORDER BY  impresora")
        End If
    End Sub

    Public Sub fillPrintersOnComboBox()

        ComboBox1.Items.Clear()

        For Each printer As String In PrinterSettings.InstalledPrinters
            ComboBox1.Items.Add(printer)
        Next
    End Sub

    Public Sub llenaCombo(ByVal Data As String)
        ' Only the first row is used. With no rows, Rows(0) throws, and the Load handler's catch
        ' logs the exception.
        Dim list2 As Object = sql.SQLTable("" & Data, ConnectionString)
        txtImpresora.Text = list2.Rows(0)("impresora")
        ComboBox1.Text = list2.Rows(0)("impresora_windows")
        ' Locking the name keeps the key that GuardaImpresora uses to find and update this row.
        txtImpresora.Enabled = False
    End Sub


    Private Sub Desing()
        btnAceptar.BackColor = Color.FromArgb(22, 160, 134)
        btnCancelar.BackColor = Color.FromArgb(205, 97, 85)

        btnAceptar.ForeColor = Color.FromArgb(251, 251, 251)
        btnCancelar.ForeColor = Color.FromArgb(251, 251, 251)
    End Sub

    Private Sub MyMessage(ByVal mensaje As String)
        ' Parameters use the same ?Key=Value layout that ObtieneParametro parses.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim [lib] As SQLCloudTools
            Dim dt As DataTable

            [lib] = New SQLCloudTools
            ' The script's code, date and references come from formatosdelta through
            ' scriptsConnectionString. A missing format returns "" without running anything.
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                EjecutaNetScript = ""
                Exit Function
            End If
            If Referencias <> "" Then
                ' Stored references have {app} replaced with AppPath and are appended after any
                ' references the caller passed, joined by ";".
                Referencias = Referencias & ";" & Replace(dt.Rows(0)("referencias").ToString(), "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0)("referencias").ToString(), "{app}", AppPath)
            End If
            Console.WriteLine([lib].RunAssembly(dt.Rows(0)("codigo").ToString(), Procedimiento, CDate(dt.Rows(0)("usufecha").ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            ' The script's result comes from getReturnValue. RunAssembly's own output is only
            ' echoed to the console.
            EjecutaNetScript = [lib].getReturnValue
        Catch ex As Exception
            EjecutaNetScript = "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    Private Function cNull(dato As String) As String
        Try
            ' Trim on Nothing throws, so a null input yields "".
            cNull = dato.Trim
        Catch ex As Exception
            cNull = ""
        End Try
    End Function

    ''' <summary>
    ''' Finds a key case-insensitively in MyParameters. For example, "?IMPRESORA=Caja1?X=2" gives
    ''' key "IMPRESORA" at positions 2..10, then the value is read from position 12 up to the next
    ''' "?", which returns "Caja1". Returns "" when the key is absent.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim mParam As String = ""
        Dim actParam As String = MyParameters
        Dim bBuscando As Boolean = True
        Dim pSig As Integer = 0
        Dim pIgual As Integer = 0

        If MyParameters = "" Then
            Return ""
        End If

        Do While bBuscando
            pSig = actParam.IndexOf("?")
            pIgual = actParam.IndexOf("=")

            If pSig >= 0 And pIgual >= 0 Then
                ' Length pIgual-1 equals the key length because actParam always starts at its "?"
                ' here.
                mParam = Mid(actParam, pSig + 2, pIgual - 1)
                If UCase(mParam) = UCase(strParametro) Then
                    bBuscando = False
                    pSig = pIgual + 2
                    actParam = Mid(actParam, pSig)
                    pIgual = actParam.IndexOf("?")
                    If pIgual >= 0 Then actParam = Mid(actParam, 1, pIgual)
                Else
                    ' Skips past the current "=", then cuts the string back to the next "?" so the
                    ' next pass starts at a key.
                    actParam = Mid(actParam, pIgual + 2)
                    pSig = actParam.IndexOf("?")
                    pIgual = actParam.IndexOf("=")

                    If pSig >= 0 And pIgual >= 0 Then
                        actParam = Mid(actParam, pSig + 1)
                    Else
                        bBuscando = False
                        actParam = ""
                    End If
                End If
            Else
                bBuscando = False
                actParam = ""
            End If
        Loop

        Return actParam
    End Function

    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbNewLine
        Dim sFilename As Object

        ' One file per day, named with the yyyyMMdd date, so each run appends to that day's log.
        sFilename = String.Format("{0}\Log R_IMPRESORAS{1:yyyyMMdd}.txt", AppPath, Now)

        Try
            File.AppendAllText(sFilename, Now.ToString & " --- " & sData)
        Catch

        End Try
        Console.Write(sData)
    End Sub

End Class
